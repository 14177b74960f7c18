' Keeps the records that make up one designer page and a case-insensitive registry of generated
' control names, so that new names on the page do not collide. Records live in an ordered list and
' are found by name, by table alias or by index; CreateRecord adds each record's name to the
' registry. The registry is two tables of counts keyed by upper-cased names: one for the whole
' page, and one that also counts names added for new panels. Every GetAutoGenerated function tries
' a base name first and then appends 1, 2, 3 and so on until the key is free. Guarded members call
' InitializingCheck, which warns the user when the page has left its initializing state.
Option Explicit On 
Option Compare Binary
Imports Microsoft.VisualBasic
Imports GalvaVik.DesignerUI.PageBuilder
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Collections
Imports System.Windows.Forms
Imports BaseClasses.Data
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer

Namespace Designer.PageBuilder

    ''' <summary>
    ''' Holds the page's records and name registry for the page file given to the constructor.
    ''' </summary>
    Friend Class PageInfo
        ''' <summary>
        ''' Records in the order they were created; page-level button logic depends on this order.
        ''' </summary>
        Private _records As ArrayList
        ''' <summary>
        ''' Starts True. The Initializing setter can only move it from True to False, but
        ''' CreateRecord and the button methods also set it directly.
        ''' </summary>
        Private _initializing As Boolean
        ''' <summary>
        ''' Maps each upper-cased name to the number of times it was registered for the page.
        ''' MasterDictionary reads and replaces this table.
        ''' </summary>
        Private _genTagNames As Hashtable
        ''' <summary>
        ''' Same kind of count table, but AddToMasterDictionary writes to it for every name,
        ''' including new-panel names that skip the page table.
        ''' </summary>
        Private _newPanelGenTagNames As Hashtable
        Private _fullFilePath As String

        ''' <summary>
        ''' Shared by all instances; while True, InitializingCheck shows no warning.
        ''' </summary>
        Friend Shared _exempt As Boolean = False
        ''' <summary>
        ''' Shared, so once a user presses Cancel on the warning, no PageInfo in the process shows
        ''' it again.
        ''' </summary>
        Protected Shared _suppressWarning As Boolean = False

        Friend Sub New(ByVal fullFilePath As String)
            MyBase.New()
            _initializing = True
            ' The list starts with room for three records and grows as needed; both name tables
            ' start with room for 100 entries.
            _records = New ArrayList(3)
            _genTagNames = New Hashtable(100)
            _newPanelGenTagNames = New Hashtable(100)
            _fullFilePath = fullFilePath
        End Sub

        Friend ReadOnly Property NumberOfRecords() As Integer
            Get
                Return _records.Count
            End Get
        End Property

        ''' <summary>
        ''' Shows an OK/Cancel warning when a guarded member runs after initialization has ended,
        ''' unless warnings are exempt or suppressed. It returns True on every path, so callers that
        ''' test the result always carry on after the dialog closes.
        ''' </summary>
        Friend Function InitializingCheck(ByVal functionName As String) As Boolean
            If Not _exempt AndAlso Not _suppressWarning Then
                If Not _initializing Then
                    Dim result As DialogResult = MessageBox.Show("You cannot and should not call the " & functionName & " function/property from your area of code.", "Invalid Function Call", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)
                    If (result = DialogResult.Cancel) Then
                        ' Cancel means "stop warning me", and it applies to every instance.
                        _suppressWarning = True
                    End If
                End If
            End If
            Return True
        End Function

        Friend Property Initializing() As Boolean
            Get
                Return _initializing
            End Get
            Set(ByVal Value As Boolean)
                ' Only the change from True to False is applied; setting True, or False when it is
                ' already False, does nothing.
                If Not InitializingCheck("Set Initializing") Then Return
                If _initializing AndAlso Not Value Then
                    _initializing = Value
                End If
            End Set
        End Property

        Friend Function CreateRecord(ByVal name As String, ByVal panelType As String, ByVal panelPath As String, ByVal startingID As String, _
                                        ByVal tableAlias As String, ByRef item As HTMLEditor.BaseItem, ByVal isNewPanel As Boolean, ByVal isFirstPanelOnPage As Boolean, ByVal QueryDef As ComponentDefinitionTypes.QueryDefinition, ByVal defaultSortOrder As String, ByVal secondarySortOrder As String, ByVal cbf As ComponentDefinition) As RecordInfo
            ' The page is put back into the initializing state, and it stays there after this call
            ' returns.
            _initializing = True

            ' A name that is already registered returns the existing record. In that case every
            ' other argument, including tableAlias, is ignored.
            Dim rec As RecordInfo = GetRecord(name)
            If IsNothing(rec) Then
                rec = New RecordInfo(Me, name, panelType, panelPath, QueryDef, startingID, item, 0, isNewPanel, isFirstPanelOnPage, cbf, defaultSortOrder, secondarySortOrder)
                ' A top-level record is its own parent record.
                rec._parentRecord = rec
                rec.TableAlias = tableAlias
                _records.Add(rec)
            End If

            ' This runs on the reuse path too, so calling CreateRecord twice with "Orders" leaves
            ' a count of 2 in both name tables.
            AddToMasterDictionary(rec.Name, False)

            Return rec
        End Function

        Friend Sub RemoveRecord(ByVal name As String)
            If Not InitializingCheck("RemoveRecord") Then Return
            Dim rec As RecordInfo = GetRecord(name)
            If Not IsNothing(rec) Then
                _records.Remove(rec)
            End If
        End Sub

        ''' <summary>
        ''' Makes a linear scan and returns the first match. Under Option Compare Binary the = test
        ''' is case-sensitive, unlike the name registry.
        ''' </summary>
        Friend Function GetRecord(ByVal recordName As String) As RecordInfo
            For Each rec As RecordInfo In _records
                If rec.Name = recordName Then Return rec
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the first record whose alias matches exactly, or Nothing. If several records
        ''' share an alias, later ones are never returned.
        ''' </summary>
        Friend Function GetRecordByTable(ByVal tableAlias As String) As RecordInfo
            For Each rec As RecordInfo In _records
                If rec.TableAlias = tableAlias Then Return rec
            Next
            Return Nothing
        End Function

        Friend Function GetRecord(ByVal index As Long) As RecordInfo
            Return CType(BaseInfo.GetItem(_records, index), RecordInfo)
        End Function

        ''' <summary>
        ''' Probes the page table with the upper-cased key, so "Total" and "TOTAL" collide. For
        ''' example, if GetVbName("Total") is already registered, it tries GetVbName("Total1"), then
        ''' "Total2", and so on up to 99999. It only proposes a name and does not register it, so
        ''' two calls made before AddToMasterDictionary can return the same name.
        ''' </summary>
        Friend Function GetTemporaryAutoGeneratedName(ByVal name As String) As String
            Dim genTagNames As Hashtable = Me.MasterDictionary
            Dim itemName As String = BaseClasses.Data.BaseColumn.GetVbName(name).ToUpper(CultureInfo.InvariantCulture)
            If IsNothing(genTagNames(itemName)) Then
                Return BaseClasses.Data.BaseColumn.GetVbName(name)
            Else
                Dim count As Integer = 1
                While count <= 99999
                    Dim suffixedName As String = BaseClasses.Data.BaseColumn.GetVbName(name & count.ToString)
                    itemName = suffixedName.ToUpper(CultureInfo.InvariantCulture)
                    If IsNothing(genTagNames(itemName)) Then
                        Return suffixedName
                    End If
                    count = count + 1
                End While
            End If

            ' Reached only after every suffix from 1 to 99999 is taken.
            Return BaseClasses.Data.BaseColumn.GetVbName("")
        End Function

        ''' <summary>
        ''' Follows the same probe as GetTemporaryAutoGeneratedName, but builds candidates with
        ''' PanelBuilder.GetFieldValueName and allows up to 999999 suffixes. The suffix is added to
        ''' the raw field name before the builder formats it.
        ''' </summary>
        Friend Function GetAutoGeneratedFieldValueName(ByVal fieldName As String) As String
            Dim genTagNames As Hashtable = Me.MasterDictionary
            Dim itemName As String = PanelBuilder.GetFieldValueName(fieldName)
            Dim itemAccessName As String = itemName.ToUpper(CultureInfo.InvariantCulture)
            If IsNothing(genTagNames(itemAccessName)) Then
                Return itemName
            Else
                Dim count As Integer = 1
                While count <= 999999
                    itemName = PanelBuilder.GetFieldValueName(fieldName & count.ToString)
                    itemAccessName = itemName.ToUpper(CultureInfo.InvariantCulture)
                    If IsNothing(genTagNames(itemAccessName)) Then
                        Return itemName
                    End If
                    count = count + 1
                End While
            End If

            ' Reached only when every suffixed candidate is already registered.
            Return PanelBuilder.GetFieldValueName("")
        End Function

        ''' <summary>
        ''' Follows the same probe pattern for label names: base name first, then fieldName1,
        ''' fieldName2 and so on, each formatted by GetFieldLabelName and checked upper-cased.
        ''' </summary>
        Friend Function GetAutoGeneratedFieldLabelName(ByVal fieldName As String) As String
            Dim genTagNames As Hashtable = Me.MasterDictionary
            Dim itemName As String = PanelBuilder.GetFieldLabelName(fieldName)
            Dim itemAccessName As String = itemName.ToUpper(CultureInfo.InvariantCulture)
            If IsNothing(genTagNames(itemAccessName)) Then
                Return itemName
            Else
                Dim count As Integer = 1
                While count <= 999999
                    itemName = PanelBuilder.GetFieldLabelName(fieldName & count.ToString)
                    itemAccessName = itemName.ToUpper(CultureInfo.InvariantCulture)
                    If IsNothing(genTagNames(itemAccessName)) Then
                        Return itemName
                    End If
                    count = count + 1
                End While
            End If

            Return PanelBuilder.GetFieldLabelName("")
        End Function

        ''' <summary>
        ''' The filter-button name is the field name plus "FilterButton", made unique by the
        ''' 99999-suffix probe.
        ''' </summary>
        Friend Function GetAutoGeneratedFilterButtonName(ByVal fieldName As String) As String
            Return GetTemporaryAutoGeneratedName(fieldName & "FilterButton")
        End Function

        ''' <summary>
        ''' For a new panel, collisions are checked against the new-panel table. That table also
        ''' holds names that AddToMasterDictionary kept out of the page table.
        ''' </summary>
        Friend Function GetAutoGeneratedFilterName(ByVal fieldName As String, ByVal isNewPanel As Boolean) As String
            Dim genTagNames As Hashtable = Me.MasterDictionary
            If isNewPanel Then genTagNames = NewPanelMasterDictionary

            Dim itemName As String = PanelBuilder.GetFieldFilterName(fieldName)
            Dim itemAccessName As String = itemName.ToUpper(CultureInfo.InvariantCulture)
            If IsNothing(genTagNames(itemAccessName)) Then
                Return itemName
            Else
                Dim count As Integer = 1
                While count <= 999999
                    itemName = PanelBuilder.GetFieldFilterName(fieldName & count.ToString)
                    itemAccessName = itemName.ToUpper(CultureInfo.InvariantCulture)
                    If IsNothing(genTagNames(itemAccessName)) Then
                        Return itemName
                    End If
                    count = count + 1
                End While
            End If

            Return PanelBuilder.GetFieldFilterName("")
        End Function

        ''' <summary>
        ''' Makes the search name unique per table name, using the shared suffix probe against the
        ''' page table.
        ''' </summary>
        Friend Function GetAutoGeneratedSearchName(ByVal tableName As String) As String
            Dim genTagNames As Hashtable = Me.MasterDictionary
            Dim itemName As String = PanelBuilder.GetSearchName(tableName)
            Dim itemAccessName As String = itemName.ToUpper(CultureInfo.InvariantCulture)
            If IsNothing(genTagNames(itemAccessName)) Then
                Return itemName
            Else
                Dim count As Integer = 1
                While count <= 999999
                    itemName = PanelBuilder.GetSearchName(tableName & count.ToString)
                    itemAccessName = itemName.ToUpper(CultureInfo.InvariantCulture)
                    If IsNothing(genTagNames(itemAccessName)) Then
                        Return itemName
                    End If
                    count = count + 1
                End While
            End If

            Return PanelBuilder.GetSearchName("")
        End Function

        ''' <summary>
        ''' Page-total names use the same probe, with GetPageTotalName formatting each candidate.
        ''' </summary>
        Friend Function GetAutoGeneratedPageTotalName(ByVal fieldName As String) As String
            Dim genTagNames As Hashtable = Me.MasterDictionary
            Dim itemName As String = PanelBuilder.GetPageTotalName(fieldName)
            Dim itemAccessName As String = itemName.ToUpper(CultureInfo.InvariantCulture)
            If IsNothing(genTagNames(itemAccessName)) Then
                Return itemName
            Else
                Dim count As Integer = 1
                While count <= 999999
                    itemName = PanelBuilder.GetPageTotalName(fieldName & count.ToString)
                    itemAccessName = itemName.ToUpper(CultureInfo.InvariantCulture)
                    If IsNothing(genTagNames(itemAccessName)) Then
                        Return itemName
                    End If
                    count = count + 1
                End While
            End If

            Return PanelBuilder.GetPageTotalName("")
        End Function

        ''' <summary>
        ''' Page-total header names use the same probe and check upper-cased candidates against the
        ''' page table.
        ''' </summary>
        Friend Function GetAutoGeneratedPageTotalHeaderName(ByVal fieldName As String) As String
            Dim genTagNames As Hashtable = Me.MasterDictionary
            Dim itemName As String = PanelBuilder.GetPageTotalHeaderName(fieldName)
            Dim itemAccessName As String = itemName.ToUpper(CultureInfo.InvariantCulture)
            If IsNothing(genTagNames(itemAccessName)) Then
                Return itemName
            Else
                Dim count As Integer = 1
                While count <= 999999
                    itemName = PanelBuilder.GetPageTotalHeaderName(fieldName & count.ToString)
                    itemAccessName = itemName.ToUpper(CultureInfo.InvariantCulture)
                    If IsNothing(genTagNames(itemAccessName)) Then
                        Return itemName
                    End If
                    count = count + 1
                End While
            End If

            Return PanelBuilder.GetPageTotalHeaderName("")
        End Function

        ''' <summary>
        ''' The per-table page-total group name uses the same probe, keyed by table name rather than
        ''' field name.
        ''' </summary>
        Friend Function GetAutoGeneratedPageTotalGroupName(ByVal tableName As String) As String
            Dim genTagNames As Hashtable = Me.MasterDictionary
            Dim itemName As String = PanelBuilder.GetPageTotalGroupName(tableName)
            Dim itemAccessName As String = itemName.ToUpper(CultureInfo.InvariantCulture)
            If IsNothing(genTagNames(itemAccessName)) Then
                Return itemName
            Else
                Dim count As Integer = 1
                While count <= 999999
                    itemName = PanelBuilder.GetPageTotalGroupName(tableName & count.ToString)
                    itemAccessName = itemName.ToUpper(CultureInfo.InvariantCulture)
                    If IsNothing(genTagNames(itemAccessName)) Then
                        Return itemName
                    End If
                    count = count + 1
                End While
            End If

            Return PanelBuilder.GetPageTotalGroupName("")
        End Function

        ''' <summary>
        ''' Grand-total names for a field use the same probe with up to 999999 suffixes.
        ''' </summary>
        Friend Function GetAutoGeneratedGrandTotalName(ByVal fieldName As String) As String
            Dim genTagNames As Hashtable = Me.MasterDictionary
            Dim itemName As String = PanelBuilder.GetGrandTotalName(fieldName)
            Dim itemAccessName As String = itemName.ToUpper(CultureInfo.InvariantCulture)
            If IsNothing(genTagNames(itemAccessName)) Then
                Return itemName
            Else
                Dim count As Integer = 1
                While count <= 999999
                    itemName = PanelBuilder.GetGrandTotalName(fieldName & count.ToString)
                    itemAccessName = itemName.ToUpper(CultureInfo.InvariantCulture)
                    If IsNothing(genTagNames(itemAccessName)) Then
                        Return itemName
                    End If
                    count = count + 1
                End While
            End If

            Return PanelBuilder.GetGrandTotalName("")
        End Function

        ''' <summary>
        ''' The per-table grand-total group name uses the same probe.
        ''' </summary>
        Friend Function GetAutoGeneratedGrandTotalGroupName(ByVal tableName As String) As String
            Dim genTagNames As Hashtable = Me.MasterDictionary
            Dim itemName As String = PanelBuilder.GetGrandTotalGroupName(tableName)
            Dim itemAccessName As String = itemName.ToUpper(CultureInfo.InvariantCulture)
            If IsNothing(genTagNames(itemAccessName)) Then
                Return itemName
            Else
                Dim count As Integer = 1
                While count <= 999999
                    itemName = PanelBuilder.GetGrandTotalGroupName(tableName & count.ToString)
                    itemAccessName = itemName.ToUpper(CultureInfo.InvariantCulture)
                    If IsNothing(genTagNames(itemAccessName)) Then
                        Return itemName
                    End If
                    count = count + 1
                End While
            End If

            Return PanelBuilder.GetGrandTotalGroupName("")
        End Function

        ''' <summary>
        ''' Grand-total header names use the same probe; once every suffix is used, it falls back to
        ''' the empty-name form.
        ''' </summary>
        Friend Function GetAutoGeneratedGrandTotalHeaderName(ByVal fieldName As String) As String
            Dim genTagNames As Hashtable = Me.MasterDictionary
            Dim itemName As String = PanelBuilder.GetGrandTotalHeaderName(fieldName)
            Dim itemAccessName As String = itemName.ToUpper(CultureInfo.InvariantCulture)
            If IsNothing(genTagNames(itemAccessName)) Then
                Return itemName
            Else
                Dim count As Integer = 1
                While count <= 999999
                    itemName = PanelBuilder.GetGrandTotalHeaderName(fieldName & count.ToString)
                    itemAccessName = itemName.ToUpper(CultureInfo.InvariantCulture)
                    If IsNothing(genTagNames(itemAccessName)) Then
                        Return itemName
                    End If
                    count = count + 1
                End While
            End If

            Return PanelBuilder.GetGrandTotalHeaderName("")
        End Function

        ''' <summary>
        ''' Replacing the table through this setter also changes what HowManyTimesInMasterDictionary
        ''' reads, since both use _genTagNames. The new-panel table is left as it was.
        ''' </summary>
        Friend Property MasterDictionary() As Hashtable
            Get
                Return _genTagNames
            End Get
            Set(ByVal Value As Hashtable)
                _genTagNames = Value
            End Set

        End Property

        Private ReadOnly Property NewPanelMasterDictionary() As Hashtable
            Get
                Return _newPanelGenTagNames
            End Get
        End Property

        Friend ReadOnly Property FullFilePath() As String
            Get
                Return _fullFilePath
            End Get
        End Property


        ''' <summary>
        ''' Registers the first capture of the named group cname when regx matches txt. Text shorter
        ''' than 11 characters is skipped before the regex runs.
        ''' </summary>
        Friend Sub CheckRegexAndAdd(ByVal txt As String, ByVal regx As Regex, ByVal cname As String)
            If txt.Length < 11 Then Return
            Dim item As Match = regx.Match(txt)
            If item.Success Then
                Dim key As String = item.Groups(cname).Captures(0).Value
                Me.AddToMasterDictionary(key)
            End If
        End Sub

        ''' <summary>
        ''' Increments the count for the upper-cased name. A name of Nothing or "" compares equal to
        ''' "" in VB, so it is ignored.
        ''' </summary>
        Friend Sub AddToMasterDictionary(ByVal name As String, Optional ByVal isNewPanel As Boolean = False)
            If name = "" Then Return
            Dim key As String = name.ToUpper(CultureInfo.InvariantCulture)
            ' The new-panel table is updated first and unconditionally.
            If NewPanelMasterDictionary.ContainsKey(key) Then
                NewPanelMasterDictionary(key) = NewPanelMasterDictionary(key) + 1
            Else
                Me.NewPanelMasterDictionary.Add(key, 1)
            End If

            ' New-panel names stop here, so they stay invisible to lookups on the page table.
            If isNewPanel Then
                Return
            End If
            If MasterDictionary.ContainsKey(key) Then
                MasterDictionary(key) = MasterDictionary(key) + 1
            Else
                Me.MasterDictionary.Add(key, 1)
            End If

        End Sub

        Friend Function IsInMasterDictionary(ByVal name As String) As Boolean
            Return Me.HowManyTimesInMasterDictionary(name) > 0
        End Function

        ''' <summary>
        ''' Returns the registration count from the page table only, or 0 when the name is absent.
        ''' The name must not be Nothing, because ToUpper is called on it.
        ''' </summary>
        Friend Function HowManyTimesInMasterDictionary(ByVal name As String) As Integer
            Dim key As String = name.ToUpper(CultureInfo.InvariantCulture)
            If _genTagNames.ContainsKey(key) Then
                Return CInt(_genTagNames(key))
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Creates the button on the first record that cannot hold multiple records, and returns
        ''' Nothing if there is none. The Finally block restores the earlier initializing state even
        ''' when CreateButton throws.
        ''' </summary>
        Friend Function CreatePageLevelButton(ByVal buttonName As String, ByVal buttonAction As PanelTemplate.ButtonActionTypes, ByRef item As HTMLEditor.BaseItem, ByVal shown As Boolean) As ButtonInfo
            If Not InitializingCheck("CreatePageLevelButton") Then Return Nothing
            Dim wasInitializing As Boolean = _initializing
            Try
                _initializing = True
                Dim rec As RecordInfo
                For Each rec In _records
                    If Not rec.CanHaveMultipleRecords Then
                        Return rec.CreateButton(buttonName, buttonAction, item, shown, True)
                    End If
                Next
                Return Nothing
            Finally
                _initializing = wasInitializing
            End Try
        End Function

        Friend Sub CopyPageLevelButtons()
            If Not InitializingCheck("CopyPageLevelButtons") Then Return
            Dim wasInitializing As Boolean = _initializing

            ' First search for the buttons on the single record panels
            Try
                _initializing = True
                Dim button As ButtonInfo
                Dim rec As RecordInfo
                For Each rec In _records
                    ' Each single-record record's buttons are read by index from 0 until GetButton
                    ' returns Nothing, with at most 100000 indexes tried.
                    If Not rec.CanHaveMultipleRecords Then
                        Dim ctr As Integer = 0
                        Do
                            button = rec.GetButton(ctr)
                            If IsNothing(button) Then
                                Exit Do
                            Else
                                Select Case button.ButtonActionType
                                    Case PanelTemplate.ButtonActionTypes.CancelButton, _
                                         PanelTemplate.ButtonActionTypes.OKButton, _
                                         PanelTemplate.ButtonActionTypes.SaveButton
                                        Dim newrec As RecordInfo
                                        For Each newrec In _records
                                            ' Cancel, OK and Save buttons are copied, by name,
                                            ' action, item and original visibility, onto every
                                            ' other single-record record. Passing False marks
                                            ' these as copies, unlike the True used in
                                            ' CreatePageLevelButton.
                                            If Not newrec.CanHaveMultipleRecords AndAlso Not rec Is newrec Then
                                                newrec.CreateButton(button.Name, button.ButtonActionType, button.Item, button.WasOriginallyShown, False)
                                            End If
                                        Next
                                End Select
                            End If
                            ctr = ctr + 1
                        Loop While (ctr < 100000)
                    End If
                Next
            Finally
                _initializing = wasInitializing
            End Try
        End Sub

        ' Return justification for a specified column
        Friend Function GetJustification(ByVal recInfo As RecordInfo, ByVal colName As String) As TableProperties.JustificationChoices
            ' Reading Common.SchemaMgr creates and stores a schema manager in session state if
            ' none is loaded yet.
            Return AppWizardUtils.GetJustification(recInfo.TableDefinition, colName, SchemaManagement.Common.SchemaMgr)
        End Function

        ''' <summary>
        ''' Returns the live internal list, not a copy, so adding or removing items changes the
        ''' page's records.
        ''' </summary>
        Friend Overloads Function GetRecordsArray() As ArrayList
            Return _records
        End Function

    End Class
End Namespace
