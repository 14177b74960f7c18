' Turns database schema changes for linked tables into edits of one component binding XML file,
' then applies those edits. The constructor loads the file into CompDef. ScanForChanges passes
' each table manager to PopulateCDFChanges, whose Migrate* helpers inspect CompDef and queue
' CDFChange or CDFChangeUniversal entries in four caches; the OrderSort helper is the one that
' also writes to CompDef directly. MigrationNeeded reports whether any cache holds entries, and
' CanPerformChanges probes that the file can be written. Migrate replays the caches in a fixed
' order against CompDef and prints the result back to FilePath, with status text going to the
' SchemaManager given at construction.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.IO
Imports GalvaVik.Designer.CDF
Imports GalvaVik.UI.Common
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.DesignerUI
Imports BaseClasses.Utils
Imports GalvaVik.Designer.CDF.ComponentDefinitionTypes
Imports System.Linq
Imports System.Text.RegularExpressions
Namespace Designer.SchemaManagement
    ''' <summary>
    ''' Each instance serves one file, and Migrate applies only what earlier ScanForChanges calls
    ''' queued. RollBackChanges rewrites the file from the in-memory CompDef. Dispose releases the
    ''' schema manager and the main cache.
    ''' </summary>
    Friend Class CDFFileMigrationManager
        Implements IDisposable
        ''' <summary>
        ''' The constructor reads the file at this path, and Migrate, CanPerformChanges and
        ''' RollBackChanges write to it. GetHashCode is derived from it.
        ''' </summary>
        Friend ReadOnly Property FilePath() As String
            Get
                Return _FilePath
            End Get
        End Property
        ''' <summary>
        ''' Holds per-attribute and per-compositor edits. In Migrate, an Any-type entry that has the
        ''' Delete action or an empty NewValue removes the whole control, not just one attribute
        ''' (see ShouldDeleteCompositor).
        ''' </summary>
        Private _CDFChangeCache As New CDFChangeCache
        ''' <summary>
        ''' Holds whole-list replacements (Selects, Joins, ControlsToFilter and the OrderSort
        ''' enumerations), each tied to a compositor name. Migrate applies them last, after the
        ''' per-attribute caches.
        ''' </summary>
        Private _CDFChangeUniversalCache As New CDFChangeUniversalCache
        ''' <summary>
        ''' Holds pending formula rewrites. MigrateFormula reads back and replaces an earlier entry
        ''' for the same compositor and key, so several renames in one scan stack on one formula.
        ''' </summary>
        Private _CDFFormulaChangeCache As New CDFChangeCache
        ''' <summary>
        ''' Keeps PopulateValue edits out of the main cache, so Migrate only sets the attribute
        ''' value here and never treats a Delete as removal of the control.
        ''' </summary>
        Private _ControlsWithPopulateAttributes As New CDFChangeCache
        ''' <summary>
        ''' _OldFieldName and _NewFieldName carry the rename pair from ChangeDatabaseFieldInFormula
        ''' to ReplaceFieldNameMethod, because a regex match evaluator takes only the match as its
        ''' argument.
        ''' </summary>
        Private _OldFieldName As String = ""
        Private _NewFieldName As String = ""
        Private _FilePath As String
        ''' <summary>
        ''' Receives every status message sent through ReportStatus. Dispose sets it to Nothing.
        ''' </summary>
        Private _SchemaMgr As SchemaManager
        ''' <summary>
        ''' The in-memory document that all scans read and Migrate edits. It is loaded once in the
        ''' constructor and written back only by Migrate and RollBackChanges.
        ''' </summary>
        Private _CompDef As CDF.ComponentDefinition

        Private Property SchemaMgr() As SchemaManager
            Get
                Return _SchemaMgr
            End Get
            Set(ByVal Value As SchemaManager)
                _SchemaMgr = Value
            End Set
        End Property

        Private Property CompDef() As CDF.ComponentDefinition
            Get
                Return _CompDef
            End Get
            Set(ByVal Value As CDF.ComponentDefinition)
                _CompDef = Value
            End Set
        End Property

        Private Property CDFChangesCache() As CDFChangeCache
            Get
                Return _CDFChangeCache
            End Get
            Set(ByVal Value As CDFChangeCache)
                _CDFChangeCache = Value
            End Set
        End Property

        Private Property CDFChangesUniversalCache() As CDFChangeUniversalCache
            Get
                Return _CDFChangeUniversalCache
            End Get
            Set(ByVal Value As CDFChangeUniversalCache)
                _CDFChangeUniversalCache = Value
            End Set
        End Property

        Private Property CDFFormulaChangeCache() As CDFChangeCache
            Get
                Return _CDFFormulaChangeCache
            End Get
            Set(ByVal Value As CDFChangeCache)
                _CDFFormulaChangeCache = Value
            End Set
        End Property

        Private Property ControlsWithPopulateAttributes() As CDFChangeCache
            Get
                Return _ControlsWithPopulateAttributes
            End Get
            Set(ByVal Value As CDFChangeCache)
                _ControlsWithPopulateAttributes = Value
            End Set
        End Property

        '------------------------------------------------------------------------------
        'This procedure creates a new instance of this object and will initialize it with
        'the specified xml file and SchemaManager object
        'Parameters: 
        '   filePath - path of the xml file which has to scanned/modified
        '   schemaMgr - SchemaManager object
        'Returns:
        '   none
        '------------------------------------------------------------------------------
        Friend Sub New(ByVal filePath As String, ByVal schemaMgr As SchemaManager)
            ' The file must already exist because the ComponentDefinition below is loaded from it
            ' straight away. A missing file raises ArgumentException before any state is set.
            If Not File.Exists(filePath) Then
                Throw New ArgumentException("The file " & filePath & " does not exists")
            End If
            If schemaMgr Is Nothing Then
                Throw New ArgumentNullException("schemaMgr")
            End If
            _FilePath = filePath
            Me.SchemaMgr = schemaMgr
            ' The file is parsed here, so every later scan works on this one snapshot. Edits made
            ' to the file on disk after this point are not seen, and Migrate overwrites them.
            Me.CompDef = New GalvaVik.Designer.CDF.ComponentDefinition(filePath)
        End Sub

        '**********************************************************************
        '* Procedure: ScanForChanges
        '* 
        '* Purpose:   This procedure checks all the differences between the table
        '*            and CDF file which can be corrected in the migration routine.
        '*            It constructs as many as possible CDFChange objects and Updates 
        '*            the cache for the changes that can be performed in the CDF file
        '* 
        '* Parameters: 
        '*        tableManagers - ArrayList of TableSchemaManager objects that are to be checked.
        '**********************************************************************
        Friend Sub ScanForChanges(ByVal tableManagers As ArrayList)
            ' A Nothing or empty list returns early, so no scan status message is reported.
            If tableManagers Is Nothing Then
                Return
            End If
            If tableManagers.Count = 0 Then
                Return
            End If
            Dim tableMgr As TableSchemaManager
            For Each tableMgr In tableManagers
                ' The first test alone admits every action other than Link, so every table not
                ' marked Link reaches PopulateCDFChanges. That method then acts only on UnLink and
                ' ReLink and does nothing for the rest.
                If tableMgr.TableMigrationAction <> TableSchemaManager.MigrationAction.Link OrElse _
                tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.Automatic OrElse _
                 tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.Invalid OrElse _
                 tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.NotSupported OrElse _
                 tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.None Then
                    PopulateCDFChanges(tableMgr)
                End If
            Next
            ' Reported once per call, after all tables have been scanned.
            ReportStatus(New StatusMessage("Scanned component binding file " + FilePath + ".", StatusMessage.MessageType.Information))
        End Sub

        '**********************************************************************
        '* Procedure: Migrate
        '* 
        '* Purpose:   This procedure does the string replacement in the 
        '*            file based on the list of differences
        '******************************************************************************
        Friend Sub Migrate()
            ' Changes are applied in four passes against the in-memory CompDef: the main cache,
            ' then the PopulateValue edits, then the formulas, then the whole-list replacements.
            ' The document is printed back to FilePath only after the Try block completes, so an
            ' exception leaves the file on disk untouched.
            Try
                Dim cdfChange As CDFChange
                Dim cdfChangeUniversal As CDFChangeUniversal
                Dim bUpdateLayoutDef As Boolean

                Dim pb As PanelBinder
                Dim parser As New Parser.ASPXParser

                ' The PanelBinder over CompDef is used only to learn a compositor's type (Table,
                ' Record or other) and to remove compositors that get no layout handling.
                pb = New PanelBinder(CompDef)
                ' The layout XML is parsed once. Removals below edit the layouts array by
                ' reference, and the array is serialized back only at the end, and only if some
                ' Table or Record was removed.
                Dim layoutDef As LayoutDefinition = LayoutDefinition.GetLayoutFromString(CompDef.GetLayoutDefinition())
                Dim layouts() As DataLayout
                If Not layoutDef Is Nothing AndAlso Not layoutDef.Layout Is Nothing Then
                    layouts = layoutDef.Layout()
                End If
                bUpdateLayoutDef = False

                ' An entry whose compositor no longer exists is skipped silently. This includes a
                ' compositor removed by an earlier entry in this same loop.
                For Each cdfChange In CDFChangesCache.Values()
                    If CompDef.IsCompositorExisting(cdfChange.CompositorName) Then
                        Dim compositor As ComponentAttributeGroup = CompDef.GetCompositor(cdfChange.CompositorName)
                        ' Any-type entries with Delete or an empty value end here. A Table whose
                        ' Fields list emptied loses only its Fields settings. Tables and Records
                        ' with a layout are removed together with their layout markup. Everything
                        ' else is removed through the PanelBinder.
                        If ShouldDeleteCompositor(cdfChange) Then
                            Dim compositortype As String = ""
                            ' If the PanelBinder does not know the compositor, compositortype
                            ' stays empty and the last branch removes it.
                            If pb.CompositorExists(cdfChange.CompositorName) Then
                                compositortype = pb.GetCompositorType(cdfChange.CompositorName)
                            End If
                            ' Example: deleting the last column listed in a Table's Fields queues
                            ' a Delete of Fields with an empty value. This branch keeps the Table
                            ' and strips only its Fields and FieldSelectionType properties.
                            If compositortype = "Table" AndAlso cdfChange.CompositorSelectionCriteria = "Fields" Then
                                compositor.RemoveProperty("Fields", False)
                                compositor.RemoveProperty("FieldSelectionType", False)
                            ElseIf layouts IsNot Nothing AndAlso compositortype = "Table" Then
                                ' Removes the Table, its panel layout, its tags in other layout
                                ' cells, any queries that point at it, and its nested controls.
                                ' bUpdateLayoutDef makes the reduced array be saved after the
                                ' loop.
                                RemoveCompositorAndLayoutDefinition(cdfChange.CompositorName, CompDef, layouts)
                                ' RemoveCompositorAndLayoutDefinition() calls RemoveCompositor() so that is why we are not calling 
                                ' pb.RemoveCompositor() below.
                                bUpdateLayoutDef = True
                                StatusMessage.Show( _
                                    StatusMessage.MessageLevel.Information, _
                                    GetPageFilePath(FilePath) & _
                                    ":  removed " & compositortype & _
                                    " control " & cdfChange.CompositorName)
                                ' Skips the rest of the type chain for an entry whose compositor
                                ' has just been removed.
                                Continue For
                            ElseIf layouts IsNot Nothing AndAlso compositortype = "Record" Then
                                RemoveCompositorAndLayoutDefinition(cdfChange.CompositorName, CompDef, layouts)
                                ' RemoveCompositorAndLayoutDefinition() calls RemoveCompositor() so that is why we are not calling 
                                ' pb.RemoveCompositor() below.
                                bUpdateLayoutDef = True
                                StatusMessage.Show( _
                                    StatusMessage.MessageLevel.Information, _
                                    GetPageFilePath(FilePath) & _
                                    ":  removed " & compositortype & _
                                    " control " & cdfChange.CompositorName)
                                Continue For
                            Else
                                ' Also reached when no layout definition was found. A Table or
                                ' Record then loses its compositor, but its layout markup is left
                                ' as it is.
                                pb.RemoveCompositor(cdfChange.CompositorName)
                                StatusMessage.Show( _
                                    StatusMessage.MessageLevel.Information, _
                                    GetPageFilePath(FilePath) & _
                                    ":  removed " & compositortype & _
                                    " " & cdfChange.CompositorName)
                            End If
                        ElseIf cdfChange.Type = CDFChange.ChangeType.AdvancedQuery Then

                            ' AdvancedQuery entries come from
                            ' MigrateCompositorsWithAdvancedFilter. The whole query definition is
                            ' cleared, not only the clause that names the column.
                            CompDef.setQueryDefinitionInCompositor( _
                                                cdfChange.CompositorName, _
                                                Nothing)
                            StatusMessage.Show( _
                                StatusMessage.MessageLevel.Information, _
                                GetPageFilePath(FilePath) & _
                                ":  removed " + cdfChange.CompositorSelectionCriteria + " from " + cdfChange.CompositorName)

                        ElseIf cdfChange.Type = CDFChange.ChangeType.QueryLeft Then
                            ' QueryLeft and QueryRight entries come from MigrateForeignKeyQueries.
                            ' A Delete drops every query on the compositor, not just the one named
                            ' by the foreign key in CompositorSelectionCriteria.
                            If cdfChange.Action = CDFChange.ChangeAction.Delete Then
                                compositor.RemoveQuerys()
                                StatusMessage.Show( _
                                StatusMessage.MessageLevel.Information, _
                                GetPageFilePath(FilePath) & _
                                ":  removed queries from " + compositor.Name)
                            ElseIf cdfChange.Action = CDFChange.ChangeAction.Update Then
                                ' Only NewValue is passed, so which query gets the new suffix is
                                ' left to UpdateQueryLeftSuffix. The foreign key name held in
                                ' CompositorSelectionCriteria is not used here.
                                compositor.UpdateQueryLeftSuffix(cdfChange.NewValue)
                                StatusMessage.Show( _
                                StatusMessage.MessageLevel.Information, _
                                GetPageFilePath(FilePath) & _
                                ":  updated query left to  " + cdfChange.NewValue)
                            End If
                        ElseIf cdfChange.Type = CDFChange.ChangeType.QueryRight Then
                            If cdfChange.Action = CDFChange.ChangeAction.Delete Then
                                compositor.RemoveQuerys()
                                StatusMessage.Show( _
                                StatusMessage.MessageLevel.Information, _
                                GetPageFilePath(FilePath) & _
                                ":  removed queries from " + compositor.Name)
                            ElseIf cdfChange.Action = CDFChange.ChangeAction.Update Then
                                compositor.UpdateQueryRightSuffix(cdfChange.NewValue)
                                StatusMessage.Show( _
                                StatusMessage.MessageLevel.Information, _
                                GetPageFilePath(FilePath) & _
                                ":  updated query right to  " + cdfChange.NewValue)
                            End If

                        ElseIf cdfChange.Type = CDFChange.ChangeType.SelectField Then
                            ' For SelectField and the join-field entries,
                            ' CompositorSelectionCriteria holds the old column name and NewValue
                            ' holds the new one. They are queued by
                            ' MigrateCompositorsWithDataSource and
                            ' MigrateCompositorsWithTableWithJoins.
                            compositor.UpdateSelectField(cdfChange.CompositorSelectionCriteria, cdfChange.NewValue)
                            StatusMessage.Show( _
                                StatusMessage.MessageLevel.Information, _
                                GetPageFilePath(FilePath) & _
                                ": " & cdfChange.CompositorName & _
                                ": renamed " & cdfChange.CompositorSelectionCriteria & _
                                " field to" & cdfChange.NewValue & " in the data source query used by" & _
                                String.Join(",", CalculateAffectedCompositors(cdfChange.CompositorName)))
                            ' GetFiltersUsingDataSourceComp runs after each data-source edit. It
                            ' reads the filters and may report status, but it does not edit
                            ' CompDef.
                            GetFiltersUsingDataSourceComp(cdfChange.CompositorName)
                        ElseIf cdfChange.Type = CDFChange.ChangeType.JoinLeftField Then
                            ' The third argument picks the side of the join whose field is
                            ' renamed; the JoinRightField branch below passes right.
                            compositor.UpdateJoinField(cdfChange.CompositorSelectionCriteria, cdfChange.NewValue, "left")
                            StatusMessage.Show( _
                                StatusMessage.MessageLevel.Information, _
                                GetPageFilePath(FilePath) & _
                                ": " & cdfChange.CompositorName & _
                                ": renamed " & cdfChange.CompositorSelectionCriteria & _
                                " field to" & cdfChange.NewValue & " in the data source query used by" & _
                                String.Join(",", CalculateAffectedCompositors(cdfChange.CompositorName)))
                            GetFiltersUsingDataSourceComp(cdfChange.CompositorName)
                        ElseIf cdfChange.Type = CDFChange.ChangeType.JoinRightField Then
                            compositor.UpdateJoinField(cdfChange.CompositorSelectionCriteria, cdfChange.NewValue, "right")
                            StatusMessage.Show( _
                                StatusMessage.MessageLevel.Information, _
                                GetPageFilePath(FilePath) & _
                                ": " & cdfChange.CompositorName & _
                                ": renamed " & cdfChange.CompositorSelectionCriteria & _
                                " field to" & cdfChange.NewValue & " in the data source query used by" & _
                                String.Join(",", CalculateAffectedCompositors(cdfChange.CompositorName)))
                            GetFiltersUsingDataSourceComp(cdfChange.CompositorName)

                        ElseIf cdfChange.Type = CDFChange.ChangeType.FilterJoinLeftField Then
                            ' Filter join entries come from the rename branch of
                            ' MigrateCompositorsWithFilters. They edit joins kept inside the
                            ' filter's ControlsToFilter entries, not the filter's own query.
                            compositor.UpdateControlToFilterJoinsField(cdfChange.CompositorSelectionCriteria, cdfChange.NewValue, "left")
                            StatusMessage.Show( _
                                StatusMessage.MessageLevel.Information, _
                                GetPageFilePath(FilePath) & _
                                ": " & cdfChange.CompositorName & _
                                ": renamed " & cdfChange.CompositorSelectionCriteria & _
                                " field to" & cdfChange.NewValue & " in the filter")
                            GetFiltersUsingDataSourceComp(cdfChange.CompositorName)
                        ElseIf cdfChange.Type = CDFChange.ChangeType.FilterJoinRightField Then
                            compositor.UpdateControlToFilterJoinsField(cdfChange.CompositorSelectionCriteria, cdfChange.NewValue, "right")
                            StatusMessage.Show( _
                                StatusMessage.MessageLevel.Information, _
                                GetPageFilePath(FilePath) & _
                                ": " & cdfChange.CompositorName & _
                                ": renamed " & cdfChange.CompositorSelectionCriteria & _
                                " field to" & cdfChange.NewValue & " in the filter")
                            GetFiltersUsingDataSourceComp(cdfChange.CompositorName)
                        ElseIf cdfChange.Type = CDFChange.ChangeType.Chart Then 'Chart controls
                            ' Chart entries come from RemoveDataSourceFromCharts with an empty
                            ' NewValue. Their Chart type keeps ShouldDeleteCompositor from
                            ' removing the chart, so only the named property is blanked, and only
                            ' when it exists.
                            If compositor.IsPropertyExists(cdfChange.CompositorSelectionCriteria) Then
                                CompDef.CreateOrUpdateCompositorPassthroughAttribute(cdfChange.CompositorName, cdfChange.CompositorSelectionCriteria, _
                                cdfChange.NewValue)
                                StatusMessage.Show( _
                                                    StatusMessage.MessageLevel.Information, _
                                                    GetPageFilePath(FilePath) & _
                                                    ":  updated " + cdfChange.CompositorSelectionCriteria + " property of " & cdfChange.CompositorName + "control to " + cdfChange.NewValue)
                                GetFiltersUsingDataSourceComp(cdfChange.CompositorName)
                            End If
                        ElseIf compositor.IsAttributePresent(cdfChange.CompositorSelectionCriteria) Then
                            CompDef.CreateOrUpdateCompositorAttribute(cdfChange.CompositorName, cdfChange.CompositorSelectionCriteria, _
                                    cdfChange.NewValue)
                            StatusMessage.Show( _
                                    StatusMessage.MessageLevel.Information, _
                                    GetPageFilePath(FilePath) & _
                                    ":  updated " + cdfChange.CompositorSelectionCriteria + " property of " & cdfChange.CompositorName + " control to " + cdfChange.NewValue)
                        ElseIf compositor.IsPropertyExists(cdfChange.CompositorSelectionCriteria) Then
                            CompDef.CreateOrUpdateCompositorPassthroughAttribute(cdfChange.CompositorName, cdfChange.CompositorSelectionCriteria, _
                                    cdfChange.NewValue)
                            StatusMessage.Show( _
                                                StatusMessage.MessageLevel.Information, _
                                                GetPageFilePath(FilePath) & _
                                                ":  updated " + cdfChange.CompositorSelectionCriteria + " property of " & cdfChange.CompositorName + " control to " + cdfChange.NewValue)
                        End If
                    End If
                Next
                ' PopulateValue edits never reach ShouldDeleteCompositor. A Delete entry here,
                ' whose NewValue is empty, therefore sets the value to empty and keeps the
                ' control.
                For Each cdfChange In ControlsWithPopulateAttributes.Values()
                    If CompDef.IsCompositorExisting(cdfChange.CompositorName) Then
                        Dim compositor As ComponentAttributeGroup = CompDef.GetCompositor(cdfChange.CompositorName)
                        If compositor.IsAttributePresent(cdfChange.CompositorSelectionCriteria) Then
                            CompDef.CreateOrUpdateCompositorAttribute(cdfChange.CompositorName, cdfChange.CompositorSelectionCriteria, _
                                    cdfChange.NewValue)
                            StatusMessage.Show( _
                                    StatusMessage.MessageLevel.Information, _
                                    GetPageFilePath(FilePath) & _
                                    ":  updated " + cdfChange.CompositorSelectionCriteria + " property of " & cdfChange.CompositorName + " control to " + cdfChange.NewValue)
                        ElseIf compositor.IsPropertyExists(cdfChange.CompositorSelectionCriteria) Then
                            CompDef.CreateOrUpdateCompositorPassthroughAttribute(cdfChange.CompositorName, cdfChange.CompositorSelectionCriteria, _
                                    cdfChange.NewValue)
                            StatusMessage.Show( _
                                                StatusMessage.MessageLevel.Information, _
                                                GetPageFilePath(FilePath) & _
                                                ":  updated " + cdfChange.CompositorSelectionCriteria + " property of " & cdfChange.CompositorName + " control to " + cdfChange.NewValue)
                        End If
                    End If
                Next
                ' Formula entries are written as passthrough attributes without further checks.
                ' MigrateFormula only built them for keys already present in the compositor's
                ' passthrough list.
                For Each cdfChange In CDFFormulaChangeCache.Values()
                    If CompDef.IsCompositorExisting(cdfChange.CompositorName) Then
                        Dim compositor As ComponentAttributeGroup = CompDef.GetCompositor(cdfChange.CompositorName)
                        CompDef.CreateOrUpdateCompositorPassthroughAttribute(cdfChange.CompositorName, cdfChange.CompositorSelectionCriteria, _
                                                                             cdfChange.NewValue)
                        StatusMessage.Show( _
                                            StatusMessage.MessageLevel.Information, _
                                            GetPageFilePath(FilePath) & _
                                            ":  updated " + cdfChange.CompositorSelectionCriteria + " property of " & cdfChange.CompositorName + " control to " + cdfChange.NewValue)
                    End If
                Next
                ' Whole-list replacements run last. GetCompositor is called with True here, and an
                ' entry is skipped if no compositor comes back or its action is not Update.
                For Each cdfChangeUniversal In CDFChangesUniversalCache.Values()
                    Dim compositor As ComponentAttributeGroup
                    compositor = CompDef.GetCompositor(cdfChangeUniversal.CompositorName, True)
                    If cdfChangeUniversal.Action = CDFChangeUniversal.ChangeAction.Update AndAlso Not compositor Is Nothing Then
                        ' The element name picks both the property to replace and the array type
                        ' that NewValue is cast to. Producers store List.ToArray results of the
                        ' matching type; a mismatched pair would make CType throw.
                        If StringUtils.InvariantEquals(cdfChangeUniversal.ElementNameToBeModified, "Joins", False) Then
                            StatusMessage.Show( _
                                            StatusMessage.MessageLevel.Information, _
                                            GetPageFilePath(FilePath) & _
                                            ":  updated Joins from the data source query " & cdfChangeUniversal.CompositorName & _
                                            " used by " & String.Join(",", CalculateAffectedCompositors(cdfChangeUniversal.CompositorName)))
                            ' Joins are replaced as a whole list, so a join list dropped by a scan
                            ' simply disappears from the data source.
                            compositor.Joins = CType(cdfChangeUniversal.NewValue, Generated.JoinsListType())
                        End If
                        If StringUtils.InvariantEquals(cdfChangeUniversal.ElementNameToBeModified, "Selects", False) Then
                            StatusMessage.Show( _
                                            StatusMessage.MessageLevel.Information, _
                                            GetPageFilePath(FilePath) & _
                                            ":  updated Select statements from the data source query " & cdfChangeUniversal.CompositorName & _
                                            " used by " & String.Join(",", CalculateAffectedCompositors(cdfChangeUniversal.CompositorName)))
                            compositor.Selects = CType(cdfChangeUniversal.NewValue, Generated.SelectType())
                        End If
                        If StringUtils.InvariantEquals(cdfChangeUniversal.ElementNameToBeModified, "OrderBys", False) Then
                            StatusMessage.Show( _
                                                StatusMessage.MessageLevel.Information, _
                                                GetPageFilePath(FilePath) & _
                                                ":  updated Order By statements from the data source query " & cdfChangeUniversal.CompositorName & _
                                                " used by " & String.Join(",", CalculateAffectedCompositors(cdfChangeUniversal.CompositorName)))
                            compositor.OrderBys = CType(cdfChangeUniversal.NewValue, Generated.OrderByType())
                        End If
                        ' ControlsToFilter entries come from filter cleanup after a data source or
                        ' filter is deleted, or from joins that touch the unlinked table or the
                        ' deleted column.
                        If StringUtils.InvariantEquals(cdfChangeUniversal.ElementNameToBeModified, "ControlsToFilter", False) Then
                            StatusMessage.Show( _
                                            StatusMessage.MessageLevel.Information, _
                                            GetPageFilePath(FilePath) & _
                                            ":  updated Controls To Filter property of a filter " & cdfChangeUniversal.CompositorName)
                            compositor.ControlsToFilter = CType(cdfChangeUniversal.NewValue, Generated.ControlToFilterType())
                            GetFiltersUsingDataSourceComp(cdfChangeUniversal.CompositorName)
                        End If
                    End If
                Next
                ' Layouts are written back once, after every removal has edited the same array.
                If bUpdateLayoutDef AndAlso Not layoutDef Is Nothing AndAlso Not layouts Is Nothing Then
                    layoutDef.Layout = layouts
                    CompDef.SetLayoutDefinition(layoutDef.GetXMLstring())
                End If

            Catch ex As Exception
                ' The exception propagates after Finally runs, so PrintToFile below is skipped and
                ' the file keeps its old content.
                Throw ex
            Finally
                ' Runs on success and on failure alike, clearing the main form's buffered state
                ' for this file.
                MainForm.Instance.CurrentStateManager.ClearBuffer(FilePath)
            End Try


            ' Reached only when every pass succeeded. The whole CompDef is serialized over the
            ' original file.
            CompDef.PrintToFile(FilePath)
            ReportStatus(New StatusMessage("Migrated component binding file " + FilePath, StatusMessage.MessageType.Information))
        End Sub

        ''' <summary>
        ''' Walks every filter's ControlsToFilter entries looking for one that names dataSourceName,
        ''' compared with StringUtils.InvariantEquals. Matching filters are gathered in a list that
        ''' stays local; the only outward effect is the status message guarded by the name test
        ''' below.
        ''' </summary>
        Private Sub GetFiltersUsingDataSourceComp(dataSourceName As String)
            Dim foundDataSourceInFilters As Boolean
            Dim filtersListAffected As New List(Of ComponentAttributeGroup)

            ' The list of filters comes straight from CompDef. A Nothing result skips the walk
            ' entirely.
            Dim componentAttributeGroupList As ComponentAttributeGroup() = CompDef.GetAllFilters()

            If componentAttributeGroupList IsNot Nothing Then
                For Each comp As ComponentAttributeGroup In componentAttributeGroupList
                    foundDataSourceInFilters = False

                    If comp.ControlsToFilter IsNot Nothing Then
                        For Each controlTofilter As Generated.ControlToFilterType In comp.ControlsToFilter
                            If StringUtils.InvariantEquals(controlTofilter.ControlName, dataSourceName, False) Then
                                filtersListAffected.Add(comp)

                                If comp.Name IsNot Nothing AndAlso comp.Name.Length <= 0 Then
                                    StatusMessage.Show( _
                                                    StatusMessage.MessageLevel.Information, _
                                                    GetPageFilePath(FilePath) & _
                                                    ":  updated Joins from the filter " & comp.Name)

                                End If
                            End If
                        Next
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Returns, in the order given, the names of all compositors that DataSourceTab reports as
        ''' using dataSourceName. In Migrate it only builds status text, and an empty result joins
        ''' to an empty string.
        ''' </summary>
        Friend Function CalculateAffectedCompositors(ByVal dataSourceName As String) As String()
            Dim affectedCompositorsList As New List(Of String)
            Dim compositorDependentOnDataSource As ComponentAttributeGroup() = GalvaVik.DesignerUI.DataSourceTab.GetCompositorUseDataSource( _
                                dataSourceName, CompDef.GetCompositors(""))
            For Each comp As ComponentAttributeGroup In compositorDependentOnDataSource
                affectedCompositorsList.Add(comp.Name)
            Next
            Return affectedCompositorsList.ToArray()
        End Function

        ''' <summary>
        ''' Only ReLink column changes reach either branch. A rename queues a field-rename entry per
        ''' matching select or join side. A true delete (one not belonging to a rename) rebuilds
        ''' each data source's Selects and Joins without the column, or deletes the data source
        ''' outright.
        ''' </summary>
        Friend Sub MigrateCompositorsWithDataSource(ByVal tableMgr As TableSchemaManager, ByVal columnChange As ColumnSchemaChanges)
            Dim cdfChange As CDFChange
            If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                If columnChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                    Dim Selects As New List(Of Generated.SelectType)
                    Dim joinsListTypes As New List(Of Generated.JoinsListType)
                    Dim orderBys As New List(Of Generated.OrderByType)
                    Dim compositor As ComponentAttributeGroup
                    Dim comp As Generated.SelectType
                    For Each compositor In CompDef.GetAllDataSources()
                        If Not compositor.Selects Is Nothing Then
                            For Each comp In compositor.Selects
                                ' Matches compare the old display name and the linked table name.
                                ' Each matching select queues its own SelectField entry.
                                If StringUtils.InvariantEquals(comp.Field, columnChange.DisplayName.CurrentValue, True) And _
                                StringUtils.InvariantEquals(comp.Table, tableMgr.TableName, True) Then
                                    cdfChange = New CDFChange(CDFChange.ChangeAction.Update, compositor.Name, columnChange.DisplayName.CurrentValue, columnChange.DisplayName.NewValue, _
                                    CDFChange.ChangeType.SelectField)
                                    CDFChangesCache.Add(cdfChange)
                                End If
                            Next
                        End If
                        If Not compositor.Joins Is Nothing Then
                            Dim joinList As Generated.JoinsListType
                            For Each joinList In compositor.Joins
                                Dim join As Generated.JoinType
                                'The reason we have the join in the list is because in version 3, you could 
                                'have multiple join types in a list, version 4 only supports one join type in a list
                                If Not joinList.Join Is Nothing Then
                                    For Each join In joinList.Join
                                        ' Left and right sides are checked separately, so a
                                        ' self-join on the renamed column queues both a
                                        ' JoinLeftField and a JoinRightField entry.
                                        Dim leftJoinContent As Generated.JoinContentType = join.LeftJoinContent
                                        Dim rightJoinContent As Generated.JoinContentType = join.RightJoinContent
                                        If StringUtils.InvariantEquals(leftJoinContent.Field, columnChange.DisplayName.CurrentValue, True) And _
                                        StringUtils.InvariantEquals(leftJoinContent.Table, tableMgr.TableName, True) Then
                                            cdfChange = New CDFChange(CDFChange.ChangeAction.Update, compositor.Name, columnChange.DisplayName.CurrentValue, columnChange.DisplayName.NewValue, _
                                        CDFChange.ChangeType.JoinLeftField)
                                            CDFChangesCache.Add(cdfChange)
                                        End If


                                        If StringUtils.InvariantEquals(rightJoinContent.Field, columnChange.DisplayName.CurrentValue, True) And _
                                        StringUtils.InvariantEquals(rightJoinContent.Table, tableMgr.TableName, True) Then
                                            cdfChange = New CDFChange(CDFChange.ChangeAction.Update, compositor.Name, columnChange.DisplayName.CurrentValue, columnChange.DisplayName.NewValue, _
                                            CDFChange.ChangeType.JoinRightField)
                                            CDFChangesCache.Add(cdfChange)
                                        End If

                                    Next
                                End If

                            Next
                        End If
                    Next
                ElseIf columnChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Delete _
                AndAlso columnChange.IsColumnRenamed = False Then
                    Dim selectsList As New List(Of Generated.SelectType)
                    Dim joinsListTypes As New List(Of Generated.JoinsListType)
                    Dim orderBys As New List(Of Generated.OrderByType)
                    Dim compositor As ComponentAttributeGroup
                    For Each compositor In CompDef.GetAllDataSources()
                        Dim newSelectList As New List(Of Generated.SelectType)
                        Dim deleteDataSource As Boolean = False
                        Dim deleteAlias As String = ""
                        If Not compositor.Selects Is Nothing Then
                            For Each comp As Generated.SelectType In compositor.Selects
                                ' newSelectList keeps every select except the deleted column of
                                ' this table. deleteAlias and deleteDataSource record that the
                                ' column was found.
                                If Not (StringUtils.InvariantEquals(comp.Field, columnChange.ColumnName, True) And _
                                StringUtils.InvariantEquals(comp.Table, tableMgr.TableName, True)) Then
                                    newSelectList.Add(comp)
                                End If

                                If StringUtils.InvariantEquals(comp.Table, tableMgr.TableName, True) And _
                                StringUtils.InvariantEquals(comp.Field, columnChange.ColumnName, True) Then
                                    deleteAlias = comp.Table
                                    deleteDataSource = True
                                End If
                            Next
                            ' The data source survives if any remaining select still reads the
                            ' same table. Example: with Orders.Id, Orders.Total and
                            ' Customers.Name, deleting Orders.Total keeps Orders.Id, so
                            ' deleteDataSource turns False. Deleting Customers.Name instead leaves
                            ' no Customers select, so the data source goes. If nothing is left at
                            ' all, this loop is skipped and deletion stands.
                            If Not deleteAlias.Equals("") AndAlso newSelectList.Count > 0 Then
                                For Each comp As Generated.SelectType In newSelectList
                                    If StringUtils.InvariantEquals(comp.Table, deleteAlias, True) Then
                                        deleteDataSource = False
                                    End If
                                Next
                            End If

                            Dim CompPresent As Boolean = False
                            For Each comp As Generated.SelectType In compositor.Selects
                                If Not (StringUtils.InvariantEquals(comp.Field, columnChange.ColumnName, True) And _
                                StringUtils.InvariantEquals(comp.Table, tableMgr.TableName, True)) Then
                                    CompPresent = True
                                End If
                            Next
                            If CompPresent Or deleteDataSource Then
                                ' When the data source is kept, a Selects replacement is queued
                                ' only if the count dropped; in the first example, 3 entries
                                ' become 2.
                                If Not (compositor.Selects.Count.Equals(newSelectList.Count)) And deleteDataSource = False Then
                                    Dim universalChange As New CDFChangeUniversal(CDFChangeUniversal.ChangeAction.Update, newSelectList.ToArray(), compositor.Name, "Selects", CDFChangeUniversal.ChangeType.Any)
                                    CDFChangesUniversalCache.Add(universalChange)
                                ElseIf deleteDataSource Then
                                    Dim change As CDFChange
                                    ' Deleting the data source also blanks the DataSourceName of
                                    ' dependent charts and strips it from filters. Continue For
                                    ' then skips the join rebuild, since the whole data source
                                    ' goes.
                                    change = New CDFChange(CDFChange.ChangeAction.Delete, compositor.Name, "", "", CDFChange.ChangeType.Any)
                                    CDFChangesCache.Add(change)
                                    'if any filters are dependent on a datasource to filter, we need to remove their ControlToFilter
                                    RemoveDataSourceFromCharts(compositor.Name)
                                    UpdateControlsToFilterFromFilters(compositor.Name)

                                    Continue For
                                End If
                            End If
                        End If

                        Dim disctinctList As New ArrayList(2)
                        disctinctList.Add(New NameValuePair("DataSourceName", compositor.Name))
                        Dim compositorDependentOnDataSource As IList = CompDef.SelectCompositors(disctinctList)

                        Dim newJointListCorrect As New List(Of Generated.JoinsListType)

                        ' A join list is dropped as a whole when any join in it uses the deleted
                        ' column of this table on either side.
                        If Not (IsNothing(compositor.Joins)) Then

                            Dim foundDataSource As Boolean = False
                            For Each compositorJoinList As Generated.JoinsListType In compositor.Joins
                                foundDataSource = False
                                If Not compositorJoinList.Join Is Nothing Then
                                    For Each compositorJoin As Generated.JoinType In compositorJoinList.Join
                                        If (StringUtils.InvariantEquals(compositorJoin.LeftJoinContent.Table, tableMgr.TableName, True) And StringUtils.InvariantEquals(compositorJoin.LeftJoinContent.Field, columnChange.ColumnName, True)) _
                                            Or (StringUtils.InvariantEquals(compositorJoin.RightJoinContent.Table, tableMgr.TableName, True) And StringUtils.InvariantEquals(compositorJoin.RightJoinContent.Field, columnChange.ColumnName, True)) Then
                                            foundDataSource = True
                                        End If
                                    Next
                                End If
                                If foundDataSource = False Then
                                    newJointListCorrect.Add(compositorJoinList)
                                End If
                            Next
                        End If

                        If compositor.Joins IsNot Nothing And newJointListCorrect IsNot Nothing Then
                            ' A Joins replacement is queued only if at least one join list was
                            ' dropped.
                            If Not (compositor.Joins.Count.Equals(newJointListCorrect.Count)) Then
                                Dim universalChange As New CDFChangeUniversal(CDFChangeUniversal.ChangeAction.Update, newJointListCorrect.ToArray(), compositor.Name, "Joins", CDFChangeUniversal.ChangeType.Any)
                                CDFChangesUniversalCache.Add(universalChange)
                            End If
                        End If
                    Next
                End If

            End If
        End Sub

        ''' <summary>
        ''' For a ReLink rename, file upload controls whose FilenameField passthrough equals the old
        ''' display name get an Any-type Update carrying the new name. The non-empty value keeps
        ''' Migrate from treating it as a deletion. Other actions change nothing.
        ''' </summary>
        Friend Sub MigrateCompositorsWithFileUpload(ByVal tableMgr As TableSchemaManager, ByVal columnChange As ColumnSchemaChanges)
            Dim cdfChange As CDFChange

            If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                If columnChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                    If Not CompDef.GetFileUploadFields() Is Nothing Then
                        For Each compositor As ComponentAttributeGroup In CompDef.GetFileUploadFields()

                            If Not compositor Is Nothing AndAlso Not compositor.PassthroughList Is Nothing Then
                                For Each dictObj As Object In compositor.PassthroughList
                                    ' Under Option Strict Off, each list item is converted to
                                    ' DictionaryEntry at run time; an item of any other type would
                                    ' throw here.
                                    Dim varName As DictionaryEntry = CType(dictObj, DictionaryEntry)
                                    If StringUtils.InvariantEquals(varName.Key, "FilenameField", True) AndAlso _
                                    StringUtils.InvariantEquals(varName.Value.ToString(), columnChange.DisplayName.CurrentValue, True) Then
                                        cdfChange = New CDFChange(CDFChange.ChangeAction.Update, compositor.Name, "FilenameField", columnChange.DisplayName.NewValue, CDFChange.ChangeType.Any)
                                        CDFChangesCache.Add(cdfChange)
                                    End If
                                Next


                            End If
                        Next
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Queues a Chart-type update with an empty DataSourceName for every chart that uses the
        ''' data source; other dependents are left alone. The Chart type, rather than Any, keeps the
        ''' empty value from deleting the chart in Migrate.
        ''' </summary>
        Friend Sub RemoveDataSourceFromCharts(ByVal dataSourceName As String)
            Dim cdfChange As CDFChange
            Dim compositorDependentOnDataSource As ComponentAttributeGroup() = GalvaVik.DesignerUI.DataSourceTab.GetCompositorUseDataSource(dataSourceName, CompDef.GetCompositors(""))

            For Each comp As ComponentAttributeGroup In compositorDependentOnDataSource
                If comp.IsChartControl Then
                    cdfChange = New CDFChange(CDFChange.ChangeAction.Update, comp.Name, "DataSourceName", "", CDFChange.ChangeType.Chart)
                    CDFChangesCache.Add(cdfChange)
                End If
            Next
        End Sub

        ''' <summary>
        ''' This function is used to update the filters(which has data source to filter) in case the 
        ''' the data source to filter is deleted. These filters then will be valid as normal filters
        ''' </summary>
        ''' <param name="dataSourceName"></param>
        Friend Sub UpdateControlsToFilterFromFilters(ByVal dataSourceName As String)
            Dim componentAttributeGroupList As ComponentAttributeGroup()
            componentAttributeGroupList = CompDef.GetAllFilters()

            ' controlsList is reused for each filter and cleared at the top of the loop. The
            ' queued change holds a ToArray copy, so clearing the list for the next filter does
            ' not alter entries already queued.
            Dim controlsList As New List(Of Generated.ControlToFilterType)
            Dim flagToUpdateControlToFilterList As Boolean = False

            If Not componentAttributeGroupList Is Nothing Then
                For Each comp As ComponentAttributeGroup In componentAttributeGroupList
                    Dim ControlToFilterListCorrect As Boolean = True
                    flagToUpdateControlToFilterList = False
                    controlsList.Clear()

                    If Not comp.ControlsToFilter Is Nothing Then
                        Dim controlTofilter As Generated.ControlToFilterType
                        For Each controlTofilter In comp.ControlsToFilter
                            ControlToFilterListCorrect = True

                            ' Nothing entries are kept; only entries naming the removed data
                            ' source are filtered out.
                            If Not controlTofilter Is Nothing AndAlso StringUtils.InvariantEquals(controlTofilter.ControlName, dataSourceName, True) Then
                                ControlToFilterListCorrect = False
                                flagToUpdateControlToFilterList = True
                            End If
                            If ControlToFilterListCorrect Then
                                controlsList.Add(controlTofilter)
                            End If
                        Next
                    End If
                    ' A replacement is queued only for filters that actually referenced the data
                    ' source. The new list may be empty.
                    If flagToUpdateControlToFilterList Then

                        Dim universalChange As New CDFChangeUniversal(CDFChangeUniversal.ChangeAction.Update, controlsList.ToArray(), comp.Name, "ControlsToFilter", CDFChangeUniversal.ChangeType.Any)
                        CDFChangesUniversalCache.Add(universalChange)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' This function is used to update the orderby and sort property in datasource component dialog in case the 
        ''' filterby table column is deleted. 
        ''' </summary>
        ''' <param name="tableMgr"></param>
        ''' <param name="columnChange"></param>
        Friend Sub MigrateCompositorsWithOrderSort(ByVal tableMgr As TableSchemaManager, ByVal columnChange As ColumnSchemaChanges)
            Dim orderByColName As String
            Dim xmlTable As XmlTableDefinition = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.TableDefinition
            Dim OrderSortRegexMatchIndex As Integer = 0
            Dim loopCounter As Integer = 0
            Dim orderSortComp As New ArrayList
            Dim displayNameComp As New ArrayList
            Dim valueTableName As String = ""
            Dim changesMade As Boolean = False

            ' Collects every OrderSort group whose InsideControl contains the table's code name,
            ' pairing the group name with a copy of its SpecifiedItems entries. InsideControl must
            ' be enumerated before SpecifiedItems. valueTableName is not reset per group, so it
            ' can carry over from an earlier group.
            For Each dic As DictionaryEntry In CompDef.subComponentAttributeGroups
                Dim dictList As ArrayList = New ArrayList
                If CType(dic.Value, ComponentAttributeGroup).Type = "OrderSort" Then
                    Dim includedict As System.Collections.IDictionary = CType(dic.Value, ComponentAttributeGroup).GetAttributes()
                    For Each ele As DictionaryEntry In includedict
                        If ele.Key = "InsideControl" Then
                            valueTableName = ele.Value
                        End If
                        ' Contains is used rather than equality, so an InsideControl whose name
                        ' merely includes the code name also matches.
                        If ele.Key = "SpecifiedItems" And valueTableName.Contains(tableMgr.TableDefintionAccordingToSchema.TableCodeName) Then
                            orderByColName = CType(dic.Value, ComponentAttributeGroup).Name

                            ' The entries are copied into dictList, so the edits below work on a
                            ' separate list rather than on the attribute dictionary itself.
                            For Each select12 As DictionaryEntry In ele.Value
                                dictList.Add(New DictionaryEntry(select12.Key, select12.Value))
                            Next
                            Continue For
                        End If
                    Next
                End If
                ' orderByColName is declared outside the loop, so once set it keeps its value for
                ' later groups. The dictList count keeps groups without items out.
                If orderByColName IsNot Nothing AndAlso dictList.Count > 0 Then
                    orderSortComp.Add(New DictionaryEntry(orderByColName, dictList))
                End If
            Next

            For Each sdcdic As DictionaryEntry In orderSortComp
                Dim countIndex As New ArrayList
                Dim fvlist As New ArrayList
                ' countIndex is the very ArrayList stored in orderSortComp, so the additions and
                ' removals below edit that stored list.
                countIndex = CType(sdcdic.Value, ArrayList)
                fvlist = New ArrayList
                If columnChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Add Then
                    Dim Ascuiname As String = CommonUtils.GetColumnUIName(columnChange.ColumnName, tableMgr.TableDefintionAccordingToSchema)
                    Ascuiname = Ascuiname.Replace("""", "")
                    ' Example: adding column Price with UI name Unit Price appends Price Asc
                    ' mapped to Unit Price {Txt:Ascending} and Price Desc mapped to Unit Price
                    ' {Txt:Descending}. Double quotes are stripped from the UI name first.
                    countIndex.Add(New DictionaryEntry(columnChange.ColumnName + " Asc", Ascuiname + " {Txt:Ascending}"))
                    countIndex.Add(New DictionaryEntry(columnChange.ColumnName + " Desc", Ascuiname + " {Txt:Descending}"))
                ElseIf columnChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Delete Then
                    ' Matches are gathered first and removed afterwards, because removing from an
                    ' ArrayList while enumerating it throws.
                    For Each item As DictionaryEntry In sdcdic.Value
                        If item.Key = columnChange.ColumnName + " Asc" Or item.Key = columnChange.ColumnName + " Desc" Then
                            fvlist.Add(item)
                        End If
                    Next
                End If
                For Each objet As DictionaryEntry In fvlist
                    countIndex.Remove(objet)
                Next
                ' fvlist was created above, so this branch runs for every collected group. The
                ' enumeration is therefore written into CompDef now, during the scan, whatever the
                ' column action.
                If fvlist IsNot Nothing Then
                    CompDef.CreateOrUpdateFVEnumerations(sdcdic.Key, countIndex)
                    changesMade = True
                End If

                If columnChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Add Then
                    If changesMade Then
                        ' The universal entry uses the group name as its element name, which none
                        ' of Migrate's element-name checks match, so Migrate applies nothing for
                        ' it. It still counts toward MigrationNeeded.
                        Dim updatedUniversalChange As New CDFChangeUniversal(CDFChangeUniversal.ChangeAction.Update, countIndex, sdcdic.Key, sdcdic.Key, CDFChangeUniversal.ChangeType.Any)
                        CDFChangesUniversalCache.Add(updatedUniversalChange)
                    End If

                ElseIf columnChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Delete Then
                    If changesMade Then
                        Dim universalChange As New CDFChangeUniversal(CDFChangeUniversal.ChangeAction.Delete, countIndex, sdcdic.Key, sdcdic.Key, CDFChangeUniversal.ChangeType.Any)
                        CDFChangesUniversalCache.Add(universalChange)
                    End If

                End If
            Next
        End Sub

        ''' <summary>
        ''' This function is used to consider all the situation including if a filter for unlink table,
        ''' the relink table delete or rename column cases and delete that filter or update its filter 
        ''' by columnname.
        ''' </summary>
        ''' <param name="tableMgr"></param>
        ''' <param name="columnChange"></param>
        Friend Sub MigrateCompositorsWithFilters(ByVal tableMgr As TableSchemaManager, ByVal columnChange As ColumnSchemaChanges)
            ' UnLink first deletes filters bound to the table through InternalUse:Table. It then
            ' rebuilds every filter's ControlsToFilter without the entries whose joins touch the
            ' table.
            If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.UnLink Then
                Dim componentAttributeGroupList As ComponentAttributeGroup() = CompDef.GetAllFilters()
                For Each comp As ComponentAttributeGroup In componentAttributeGroupList
                    For Each dicentry As DictionaryEntry In comp.PassthroughList
                        If StringUtils.InvariantEquals(dicentry.Key, "InternalUse:Table", True) AndAlso StringUtils.InvariantEquals(dicentry.Value.ToString(), tableMgr.TableName, True) Then
                            Dim cdfChange As CDFChange

                            ' An Any-type Delete removes the filter control in Migrate. Dependent
                            ' charts and filters are then cleaned so they no longer point at it,
                            ' and Exit For stops after the first matching key.
                            cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, comp.Name, "", "", CDFChange.ChangeType.Any)

                            CDFChangesCache.Add(cdfChange)

                            'if any filters are dependent on a datasource to filter, we need to remove their ControlToFilter
                            RemoveDataSourceFromCharts(comp.Name)
                            UpdateControlsToFilterFromFilters(comp.Name)
                            Exit For
                        End If
                    Next

                Next
                ' Queuing does not edit CompDef, so the same filters come back here, including
                ' those already queued for deletion.
                componentAttributeGroupList = CompDef.GetAllFilters()
                For Each comp As ComponentAttributeGroup In componentAttributeGroupList
                    Dim ControlToFilterListCorrect As New List(Of Generated.ControlToFilterType)
                    ControlToFilterListCorrect.Clear()
                    Dim tableReference As Boolean = False
                    Dim flagUpdateControlsToFilter As Boolean = False
                    If Not comp.ControlsToFilter Is Nothing Then
                        For Each ControlToFilterEntry As Generated.ControlToFilterType In comp.ControlsToFilter
                            Dim joinsListTypes As New List(Of Generated.JoinsListType)
                            Dim entryUsesTable As Boolean = False
                            If Not ControlToFilterEntry.JoinList Is Nothing Then
                                For Each joinEntry As Generated.JoinsListType In ControlToFilterEntry.JoinList
                                    ' A join list whose TableToJoin is the unlinked table is
                                    ' skipped without setting the update flag; its entry is not kept.
                                    If StringUtils.InvariantEquals(joinEntry.TableToJoin, tableMgr.TableName, True) Then
                                        entryUsesTable = True
                                        Continue For
                                    End If

                                    If Not joinEntry.Join Is Nothing Then
                                        For Each joinType As Generated.JoinType In joinEntry.Join
                                            If StringUtils.InvariantEquals(joinType.LeftJoinContent.Table, tableMgr.TableName, True) OrElse _
                                             StringUtils.InvariantEquals(joinType.RightJoinContent.Table, tableMgr.TableName, True) Then
                                                ' Here a join on the table's columns sets
                                                ' flagUpdateControlsToFilter, while the TableToJoin
                                                ' case above does not. If a filter's only hit was
                                                ' TableToJoin, its filtered list is built but not
                                                ' queued.
                                                flagUpdateControlsToFilter = True
                                                entryUsesTable = True
                                            End If
                                        Next
                                    End If
                                Next

                            End If
                            If Not entryUsesTable Then
                                ControlToFilterListCorrect.Add(ControlToFilterEntry)
                            End If
                        Next
                        Dim cdfChangeUniversal As CDFChangeUniversal
                        If flagUpdateControlsToFilter = True Then
                            cdfChangeUniversal = New CDFChangeUniversal(CDFChangeUniversal.ChangeAction.Update, ControlToFilterListCorrect.ToArray(), comp.Name, "ControlsToFilter", CDFChangeUniversal.ChangeType.Any)
                            CDFChangesUniversalCache.Add(cdfChangeUniversal)
                        End If

                    End If
                Next

            ElseIf tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then

                ' A ReLink true delete removes filters that are bound to the table and whose Field
                ' is the deleted column. It then drops ControlsToFilter entries that have a join
                ' on that column.
                If columnChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Delete AndAlso columnChange.IsColumnRenamed = False Then
                    Dim componentAttributeGroupList As ComponentAttributeGroup() = CompDef.GetAllFilters()
                    For Each comp As ComponentAttributeGroup In componentAttributeGroupList
                        Dim foundTable As Boolean = False
                        ' The table test and the Field test are separate passes, so the order of
                        ' keys in the passthrough list does not matter.
                        For Each dicentry As DictionaryEntry In comp.PassthroughList
                            If StringUtils.InvariantEquals(dicentry.Key, "InternalUse:Table", True) AndAlso StringUtils.InvariantEquals(dicentry.Value.ToString(), tableMgr.TableName, True) Then
                                foundTable = True

                            End If
                        Next
                        If foundTable Then
                            For Each dicentry As DictionaryEntry In comp.PassthroughList
                                If StringUtils.InvariantEquals(dicentry.Key, "Field", True) AndAlso StringUtils.InvariantEquals(dicentry.Value.ToString(), columnChange.ColumnName, True) Then
                                    Dim cdfChange As CDFChange
                                    cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, comp.Name, "", "", CDFChange.ChangeType.Any)

                                    CDFChangesCache.Add(cdfChange)

                                    'if any filters are dependent on a datasource to filter, we need to remove their ControlToFilter
                                    RemoveDataSourceFromCharts(comp.Name)
                                    UpdateControlsToFilterFromFilters(comp.Name)
                                    Exit For
                                End If
                            Next
                        End If

                    Next
                    componentAttributeGroupList = CompDef.GetAllFilters()
                    For Each comp As ComponentAttributeGroup In componentAttributeGroupList
                        Dim joinDeleted As Boolean = False
                        Dim ControlToFilterListAfterJoinDeleted As New List(Of Generated.ControlToFilterType)
                        If Not comp.ControlsToFilter Is Nothing Then
                            For Each ControlToFilterEntry As Generated.ControlToFilterType In comp.ControlsToFilter
                                Dim joinsListTypes As New List(Of Generated.JoinsListType)
                                Dim entryJoinDeleted As Boolean = False
                                If Not ControlToFilterEntry.JoinList Is Nothing Then

                                    For Each joinEntry As Generated.JoinsListType In ControlToFilterEntry.JoinList
                                        If Not joinEntry.Join Is Nothing Then
                                            For Each joinType As Generated.JoinType In joinEntry.Join
                                                ' Only joins that use the exact deleted column on
                                                ' this table count; other joins to the table keep
                                                ' their entry.
                                                If (StringUtils.InvariantEquals(joinType.LeftJoinContent.Table, tableMgr.TableName, True) And StringUtils.InvariantEquals(joinType.LeftJoinContent.Field, columnChange.ColumnName, True)) Or _
                                                    (StringUtils.InvariantEquals(joinType.RightJoinContent.Table, tableMgr.TableName, True) And StringUtils.InvariantEquals(joinType.RightJoinContent.Field, columnChange.ColumnName, True)) Then
                                                    joinDeleted = True
                                                    entryJoinDeleted = True

                                                End If
                                            Next
                                        End If
                                    Next
                                End If
                                If entryJoinDeleted = False Then
                                    ControlToFilterListAfterJoinDeleted.Add(ControlToFilterEntry)
                                End If
                            Next

                            If joinDeleted Then
                                Dim cdfChangeUniversal As CDFChangeUniversal
                                cdfChangeUniversal = New CDFChangeUniversal(CDFChangeUniversal.ChangeAction.Update, ControlToFilterListAfterJoinDeleted.ToArray(), comp.Name, "ControlsToFilter", CDFChangeUniversal.ChangeType.Any)
                                CDFChangesUniversalCache.Add(cdfChangeUniversal)
                            End If
                        End If

                    Next

                ElseIf columnChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                    ' A ReLink rename updates the Field passthrough of a filter bound to the table
                    ' when it holds the old display name. Each join side inside its
                    ' ControlsToFilter that names that column queues a FilterJoinLeftField or
                    ' FilterJoinRightField entry.
                    Dim componentAttributeGroupList As ComponentAttributeGroup() = CompDef.GetAllFilters()
                    For Each comp As ComponentAttributeGroup In componentAttributeGroupList
                        Dim foundTable As Boolean = False
                        For Each dictEntry As DictionaryEntry In comp.PassthroughList
                            If StringUtils.InvariantEquals(dictEntry.Key, "InternalUse:Table", True) AndAlso StringUtils.InvariantEquals(dictEntry.Value.ToString(), tableMgr.TableName, True) Then

                                foundTable = True
                            End If
                        Next
                        If foundTable Then
                            For Each dictEntry As DictionaryEntry In comp.PassthroughList
                                If StringUtils.InvariantEquals(dictEntry.Key, "Field", True) AndAlso StringUtils.InvariantEquals(dictEntry.Value.ToString(), columnChange.DisplayName.CurrentValue, True) Then

                                    Dim change As CDFChange
                                    change = New CDFChange(CDFChange.ChangeAction.Update, comp.Name, "Field", columnChange.DisplayName.NewValue, CDFChange.ChangeType.Any)
                                    CDFChangesCache.Add(change)
                                End If
                            Next
                        End If

                        ' This join check runs for every filter, not only those bound to the
                        ' table; the table name inside the join content decides.
                        If Not comp.ControlsToFilter Is Nothing Then
                            For Each controlTofilter As Generated.ControlToFilterType In comp.ControlsToFilter

                                If Not controlTofilter.JoinList Is Nothing Then
                                    For Each joinList As Generated.JoinsListType In controlTofilter.JoinList
                                        If Not joinList.Join Is Nothing Then
                                            For Each join As Generated.JoinType In joinList.Join
                                                If StringUtils.InvariantEquals(join.LeftJoinContent.Field, columnChange.DisplayName.CurrentValue, True) And _
                                                StringUtils.InvariantEquals(join.LeftJoinContent.Table, tableMgr.TableName, True) Then
                                                    Dim cdfChange As CDFChange
                                                    cdfChange = New CDFChange(CDFChange.ChangeAction.Update, comp.Name, columnChange.DisplayName.CurrentValue, columnChange.DisplayName.NewValue, _
                                                    CDFChange.ChangeType.FilterJoinLeftField)
                                                    CDFChangesCache.Add(cdfChange)
                                                End If

                                                If StringUtils.InvariantEquals(join.RightJoinContent.Field, columnChange.DisplayName.CurrentValue, True) And _
                                                StringUtils.InvariantEquals(join.RightJoinContent.Table, tableMgr.TableName, True) Then
                                                    Dim cdfChange As CDFChange
                                                    cdfChange = New CDFChange(CDFChange.ChangeAction.Update, comp.Name, columnChange.DisplayName.CurrentValue, columnChange.DisplayName.NewValue, _
                                                    CDFChange.ChangeType.FilterJoinRightField)
                                                    CDFChangesCache.Add(cdfChange)
                                                End If

                                            Next
                                        End If

                                    Next
                                End If

                            Next

                        End If
                    Next

                End If

            End If

        End Sub
        ''' <summary>
        ''' Used on UnLink. A data source based on the table, or selecting any field of it, is
        ''' deleted; otherwise, its join lists that target the table or join on it are dropped.
        ''' Comparisons here use String.Equals, which is ordinal and case-sensitive, unlike the
        ''' StringUtils checks elsewhere.
        ''' </summary>
        Friend Sub MigrateDataSource(ByVal tableMgr As TableSchemaManager)
            Dim arrList As New ArrayList
            Dim datasourcelist As New ArrayList
            Dim componentAttributeGroupList As IList
            Dim compositor As ComponentAttributeGroup
            Dim compositorDependentOnDataSource As ComponentAttributeGroup()
            Dim compositordep As ComponentAttributeGroup
            Dim dataSourceName As String
            Dim flag As New Boolean
            Dim select1 As Generated.SelectType
            Dim cdfAddedToCahe As CDFChange
            compositorDependentOnDataSource = CompDef.GetAllDataSources

            For Each compositor In compositorDependentOnDataSource
                If compositor.TableName.Equals(tableMgr.TableName) Then
                    'delete the datasource
                    arrList = New ArrayList(2)
                    arrList.Add(New NameValuePair("DataSourceName", compositor.Name))
                    componentAttributeGroupList = CompDef.SelectCompositors(arrList)
                    For Each compositordep In componentAttributeGroupList
                        dataSourceName = compositordep.Name
                    Next

                    ' An Any-type Delete makes Migrate remove the data source. The two calls below
                    ' queue cleanup of the charts and filters that depend on it.
                    cdfAddedToCahe = New CDFChange(CDFChange.ChangeAction.Delete, compositor.Name, "", "", CDFChange.ChangeType.Any)

                    CDFChangesCache.Add(cdfAddedToCahe)

                    'if any filters are dependent on a datasource to filter, we need to remove their ControlToFilter
                    RemoveDataSourceFromCharts(compositor.Name)
                    UpdateControlsToFilterFromFilters(compositor.Name)
                Else
                    'check if table is being used as a foreignkey table for that datasource. if so delete that datasource
                    flag = False

                    ' If substitutes an empty array for Nothing, so a data source without Selects
                    ' goes straight to the join check.
                    For Each select1 In If(compositor.Selects, New Generated.SelectType() {})
                        If select1.Table.Equals(tableMgr.TableName) Then
                            'delete the datasource
                            arrList = New ArrayList(2)
                            arrList.Add(New NameValuePair("DataSourceName", compositor.Name))
                            componentAttributeGroupList = CompDef.SelectCompositors(arrList)
                            For Each compositordep In componentAttributeGroupList
                                dataSourceName = compositordep.Name
                            Next

                            cdfAddedToCahe = New CDFChange(CDFChange.ChangeAction.Delete, compositor.Name, "", "", CDFChange.ChangeType.Any)

                            CDFChangesCache.Add(cdfAddedToCahe)

                            'if any filters are dependent on a datasource to filter, we need to remove their ControlToFilter 
                            RemoveDataSourceFromCharts(compositor.Name)
                            UpdateControlsToFilterFromFilters(compositor.Name)

                            flag = True
                            ' One matching select is enough. flag then skips the join check for a
                            ' data source already queued for deletion.
                            Exit For

                        End If
                    Next

                    If flag = False Then
                        arrList = New ArrayList(2)
                        arrList.Add(New NameValuePair("DataSourceName", compositor.Name))
                        componentAttributeGroupList = CompDef.SelectCompositors(arrList)
                        For Each compositordep In componentAttributeGroupList
                            dataSourceName = compositordep.Name
                        Next

                        'check if table is being used in joins
                        Dim joinsListTypes As New List(Of Generated.JoinsListType)

                        If Not (IsNothing(compositor.Joins)) Then

                            Dim newJoin As Boolean = False
                            For Each joinList As Generated.JoinsListType In compositor.Joins
                                newJoin = False
                                ' A join list is dropped when it joins the table itself through
                                ' TableToJoin, or when any join in it uses the table on either
                                ' side. Example: with one list joining Customers and one joining
                                ' Products, unlinking Products drops the second list and queues
                                ' Joins holding one list.
                                If Not joinList.TableToJoin.Equals(tableMgr.TableName) Then
                                    If Not joinList.Join Is Nothing Then
                                        For Each join As Generated.JoinType In joinList.Join
                                            If join.LeftJoinContent.Table.Equals(tableMgr.TableName) Or join.RightJoinContent.Table.Equals(tableMgr.TableName) Then
                                                newJoin = True
                                            End If
                                        Next
                                    End If
                                Else
                                    newJoin = True
                                End If
                                If newJoin = False Then
                                    joinsListTypes.Add(joinList)
                                End If
                            Next
                        End If

                        If compositor.Joins IsNot Nothing And joinsListTypes IsNot Nothing Then
                            ' Queued only when at least one list was dropped.
                            If Not (compositor.Joins.Count.Equals(joinsListTypes.Count)) Then
                                Dim universalChange As New CDFChangeUniversal(CDFChangeUniversal.ChangeAction.Update, joinsListTypes.ToArray(), compositor.Name, "Joins", CDFChangeUniversal.ChangeType.Any)
                                CDFChangesUniversalCache.Add(universalChange)
                            End If
                        End If

                    End If

                End If
            Next

        End Sub


        ''' <summary>
        ''' Shared, so it works on any ComponentDefinition passed in. It removes compName's own
        ''' panel layout, its tags in other layouts' cells, the compositor itself, queries of Tables
        ''' and Records that point at it, and then the nested compositors. layouts is replaced
        ''' through ByRef with the surviving layouts.
        ''' </summary>
        Friend Shared Sub RemoveCompositorAndLayoutDefinition(ByVal compName As String, ByVal compDef As CDF.ComponentDefinition, ByRef layouts() As DataLayout, Optional ByVal updateLayoutDef As Boolean = True)
            Dim componentAttributeGroupList As ComponentAttributeGroup()
            Dim componentList As New List(Of DataLayout)
            Dim parser As New Parser.ASPXParser
            Dim layout As DataLayout

            For Each layout In layouts
                If layout.PanelControlName <> compName Then
                    ' With updateLayoutDef False, as in the recursive calls, cell markup is not
                    ' reparsed; only the panels of removed controls are dropped from the list.
                    If updateLayoutDef AndAlso Not IsNothing(layout.Row) Then
                        Dim layoutRowObj As RowControl
                        Dim cellObj As ColumnControl
                        For Each layoutRowObj In layout.Row
                            For Each cellObj In layoutRowObj.Cell
                                If cellObj.Value <> "" Then
                                    ' Each non-empty cell is parsed, every tag whose Identifier is
                                    ' compName is removed with its children moved up, and the cell
                                    ' is reprinted.
                                    parser.Parse(cellObj.Value)
                                    Dim tagList As ArrayList = parser.GetAllGenOrASPXTagsFromRoot()
                                    For Each tag As Parser.Tag In tagList
                                        If tag.Identifier = compName Then
                                            parser.RemoveTagAndMoveChildrenUp(tag)
                                            cellObj.Value = parser.PrintWithoutTrim()
                                        End If
                                    Next
                                End If
                            Next
                        Next
                    End If
                    componentList.Add(layout)
                End If
            Next

            ' The compositor list is taken before the removal, so the loop at the end still finds
            ' nested controls whose InsideControl is compName.
            componentAttributeGroupList = compDef.GetCompositors("")
            If compDef.IsCompositorExisting(compName) Then
                compDef.RemoveCompositor(compName, False)
                For Each comp As ComponentAttributeGroup In componentAttributeGroupList
                    If comp.Type = "Table" OrElse comp.Type = "Record" Then
                        ' A Table or Record whose query control is the removed one loses all of
                        ' its queries.
                        If comp.HasQuerys() AndAlso comp.GetQueryControlName() = compName Then
                            comp.RemoveQuerys()
                        End If
                    End If
                Next
            End If
            ' Assigned before the recursion, so nested calls filter the already reduced array.
            layouts = componentList.ToArray()

            ' Nested Tables and Records recurse to drop their own panels and children. Other
            ' nested controls are removed directly if they still exist.
            For Each comp As ComponentAttributeGroup In componentAttributeGroupList
                If comp.InsideControl = compName Then
                    If comp.Type = "Table" OrElse comp.Type = "Record" Then
                        RemoveCompositorAndLayoutDefinition(comp.Name, compDef, layouts, False)
                    ElseIf compDef.IsCompositorExisting(comp.Name) Then
                        compDef.RemoveCompositor(comp.Name, False)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Only Any-type entries can delete a control, and they do so on the Delete action or on a
        ''' Nothing or empty value. An Any-type Update of Field with an empty value would therefore
        ''' delete the control. That is why chart and foreign-key blanking use the Chart and
        ''' ForeignKey types instead.
        ''' </summary>
        Private Function ShouldDeleteCompositor(ByVal change As CDFChange) As Boolean
            Dim deleteComp As Boolean = False
            If change.Type = CDFChange.ChangeType.Any Then
                If change.NewValue Is Nothing OrElse change.NewValue = "" OrElse change.Action = CDFChange.ChangeAction.Delete Then
                    deleteComp = True
                End If
            End If
            Return deleteComp
        End Function
        '------------------------------------------------------------------------------
        'This procedure checks all the differences between the table object and corresponding object in CDF.
        'It constructs as many as possible CDFChange objects and update the cache for the changes
        'that can be performed in the file
        'Parameters: 
        '   tableMgr - TableSchemaManager object which represents the table in RDBMS
        'Returns:
        '   none
        '------------------------------------------------------------------------------
        Friend Sub PopulateCDFChanges(ByVal tableMgr As TableSchemaManager)
            Dim columnDef As ColumnDefinition
            Dim columChange As ColumnSchemaChanges
            ' UnLink walks every column of the currently linked table and passes colChange as
            ' Nothing. ReLink walks each column change and passes colDef as Nothing. Each helper
            ' reads only the argument its branch uses.
            If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.UnLink Then
                For Each columnDef In tableMgr.CurrentlyLinkedTableDefintion.GetColumns()
                    MigrateFormula(tableMgr, Nothing, columnDef)
                    MigrateCompositorsWithTableField(tableMgr, Nothing, columnDef)
                    MigrateCompositorsWithInternalUseTableAndField(tableMgr, Nothing, columnDef)
                    MigrateCompositorsWithInternalUsePopulate(tableMgr, Nothing, columnDef)
                    MigrateCompositorsWithText(tableMgr, Nothing, columnDef)
                    MigrateCompositorsWithFields(tableMgr, Nothing, columnDef)
                    MigrateForeignKeyQueries(tableMgr, Nothing, columnDef)
                Next
                ' MigrateCompositorsWithFilters ignores the Nothing change in its UnLink path, and
                ' MigrateCompositorsWithTableWithJoins treats Nothing as the unlink case. These
                ' table-level passes run once, after the column loop.
                MigrateCompositorsWithFilters(tableMgr, Nothing)
                MigrateDataSource(tableMgr)
                MigrateCompositorsWithForeignKeys(tableMgr)
                MigrateCompositorsWithTableWithJoins(tableMgr, Nothing)
            ElseIf tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                ' Order matters for formulas: MigrateFormula folds each rename into any formula
                ' change queued by an earlier column in this loop.
                For Each columChange In tableMgr.ColumnChanges()
                    MigrateFormula(tableMgr, columChange, Nothing)
                    MigrateCompositorsWithTableField(tableMgr, columChange, Nothing)
                    MigrateCompositorsWithInternalUsePopulate(tableMgr, columChange, Nothing)
                    MigrateCompositorsWithInternalUseTableAndField(tableMgr, columChange, Nothing)
                    MigrateCompositorsWithText(tableMgr, columChange, Nothing)
                    MigrateCompositorsWithFields(tableMgr, columChange, Nothing)
                    MigrateCompositorsWithAdvancedFilter(tableMgr, columChange, Nothing)
                    MigrateForeignKeyQueries(tableMgr, columChange, Nothing)
                    MigrateCompositorsWithDataSource(tableMgr, columChange)
                    MigrateCompositorsWithFilters(tableMgr, columChange)
                    MigrateCompositorsWithOrderSort(tableMgr, columChange)
                    MigrateCompositorsWithFileUpload(tableMgr, columChange)
                    MigrateCompositorsWithTableWithJoins(tableMgr, columChange)
                Next
                ' Foreign key changes are handled once per table, after all column changes.
                MigrateCompositorsWithForeignKeys(tableMgr)
            End If
        End Sub
        Private Sub MigrateCompositorsWithTableWithJoins(ByVal tableMgr As TableSchemaManager, ByVal columnChange As ColumnSchemaChanges)
            Dim compositor As ComponentAttributeGroup
            Dim joinList As Generated.JoinsListType
            Dim join As Generated.JoinType
            ' For a ReLink rename, each join side of a table-with-joins compositor that names the
            ' old display name on this table queues a join-field rename.
            If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                If columnChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                    Dim cdfChange As CDFChange
                    For Each compositor In CompDef.GetAllTablesWithJoins()
                        If Not compositor.Joins Is Nothing Then
                            For Each joinList In compositor.Joins
                                If Not joinList.Join Is Nothing Then
                                    For Each join In joinList.Join
                                        Dim leftJoinContent As Generated.JoinContentType = join.LeftJoinContent
                                        Dim rightJoinContent As Generated.JoinContentType = join.RightJoinContent
                                        If StringUtils.InvariantEquals(leftJoinContent.Field, columnChange.DisplayName.CurrentValue, True) And _
                                        StringUtils.InvariantEquals(leftJoinContent.Table, tableMgr.TableName, True) Then
                                            cdfChange = New CDFChange(CDFChange.ChangeAction.Update, compositor.Name, columnChange.DisplayName.CurrentValue, columnChange.DisplayName.NewValue, _
                                        CDFChange.ChangeType.JoinLeftField)
                                            CDFChangesCache.Add(cdfChange)
                                        End If
                                        If StringUtils.InvariantEquals(rightJoinContent.Field, columnChange.DisplayName.CurrentValue, True) And _
                                        StringUtils.InvariantEquals(rightJoinContent.Table, tableMgr.TableName, True) Then
                                            cdfChange = New CDFChange(CDFChange.ChangeAction.Update, compositor.Name, columnChange.DisplayName.CurrentValue, columnChange.DisplayName.NewValue, _
                                            CDFChange.ChangeType.JoinRightField)
                                            CDFChangesCache.Add(cdfChange)
                                        End If
                                    Next

                                End If
                            Next
                        End If
                    Next
                End If
            End If

            If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.UnLink OrElse tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                Dim columnReplaced As Boolean = False
                Dim unlink As Boolean = False
                If Not columnChange Is Nothing Then
                    ' Add and a true Delete count as a replaced column. Change, rename and
                    ' rename-related deletes do not reach the deletion pass.
                    If columnChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Add OrElse _
                    (columnChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Delete AndAlso columnChange.IsColumnRenamed = False) Then
                        columnReplaced = True
                    End If
                End If
                ' A Nothing change marks the UnLink call from PopulateCDFChanges.
                If columnChange Is Nothing Then
                    unlink = True
                End If
                If columnReplaced OrElse unlink Then
                    For Each compositor In CompDef.GetAllTablesWithJoins()
                        Dim joinPresent As Boolean = False
                        If Not compositor.Joins Is Nothing Then
                            For Each joinList In compositor.Joins
                                If Not joinList.Join Is Nothing Then
                                    For Each join In joinList.Join
                                        ' The clauses are ordered so columnChange.ColumnName is
                                        ' read only when the table matches and columnChange is
                                        ' set; with Nothing, a table match already satisfies the
                                        ' first or third clause. A match deletes the whole
                                        ' compositor once, and both loops exit.
                                        If (StringUtils.InvariantEquals(join.LeftJoinContent.Table, tableMgr.TableName, True) AndAlso columnChange Is Nothing) OrElse _
                                           (StringUtils.InvariantEquals(join.LeftJoinContent.Table, tableMgr.TableName, True) AndAlso StringUtils.InvariantEquals(join.LeftJoinContent.Field, columnChange.ColumnName, True)) OrElse _
                                           (StringUtils.InvariantEquals(join.RightJoinContent.Table, tableMgr.TableName, True) AndAlso columnChange Is Nothing) OrElse _
                                           (StringUtils.InvariantEquals(join.RightJoinContent.Table, tableMgr.TableName, True) AndAlso StringUtils.InvariantEquals(join.RightJoinContent.Field, columnChange.ColumnName, True)) Then
                                            Dim cdfChange As CDFChange
                                            cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.Name, "", "", CDFChange.ChangeType.Any)
                                            CDFChangesCache.Add(cdfChange)
                                            joinPresent = True
                                            Exit For
                                        End If
                                    Next
                                End If
                                If joinPresent = True Then
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                End If

            End If


        End Sub
        Private Sub MigrateCompositorsWithTableField(ByVal tableMgr As TableSchemaManager, ByVal colChange As ColumnSchemaChanges, ByVal colDef As ColumnDefinition)
            Dim compositor As ComponentAttributeGroup
            Dim arrList As New ArrayList(2)
            Dim componentAttributeGroupList As IList
            ' On UnLink the criteria are Table alone. On ReLink, Field is added, using the old
            ' display name for a rename so that controls still bound to it are found.
            arrList.Add(New NameValuePair("Table", tableMgr.TableName))
            If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                Dim columnName As String = colChange.ColumnName
                If colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                    columnName = colChange.DisplayName.CurrentValue
                End If
                arrList.Add(New NameValuePair("Field", columnName))
            End If

            componentAttributeGroupList = CompDef.SelectCompositors(arrList)
            For Each compositor In componentAttributeGroupList
                If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.UnLink Then
                    Dim cdfChange As CDFChange
                    ' Both entries here are Any-type Deletes, so Migrate removes the compositor
                    ' itself. Controls whose ControlToUpdate names it are handled by
                    ' MigrateDependantCompositors.
                    cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), "Table", "", CDFChange.ChangeType.Any)
                    CDFChangesCache.Add(cdfChange)
                    MigrateDependantCompositors(tableMgr, colChange, colDef, compositor.GetAttribute("Name"))
                    Dim fieldPresent As Boolean = False
                    If compositor.IsAttributePresent("Field") OrElse compositor.IsPropertyExists("Field") Then

                        cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), "Field", "", CDFChange.ChangeType.Any)
                        CDFChangesCache.Add(cdfChange)
                    End If
                ElseIf tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                    If colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Delete AndAlso colChange.IsColumnRenamed = False Then
                        Dim cdfChange As CDFChange
                        cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), "Field", "", CDFChange.ChangeType.Any)
                        CDFChangesCache.Add(cdfChange)
                        MigrateDependantCompositors(tableMgr, colChange, colDef, compositor.GetAttribute("Name"))
                    ElseIf colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                        Dim cdfChange As CDFChange
                        ' A rename updates Field to the new display name, and the dependants get
                        ' their FieldValue updated too.
                        cdfChange = New CDFChange(CDFChange.ChangeAction.Update, compositor.GetAttribute("Name"), "Field", colChange.DisplayName.NewValue, CDFChange.ChangeType.Any)
                        CDFChangesCache.Add(cdfChange)
                        'If col rename then table control(code behind) may be refering to this col in with M.thisrowByKey or Table_q.Get. Update that
                        MigrateDependantCompositors(tableMgr, colChange, colDef, compositor.GetAttribute("Name"))
                    End If
                End If
            Next
        End Sub
        Private Sub MigrateDependantCompositors(ByVal tableMgr As TableSchemaManager, ByVal colChange As ColumnSchemaChanges, ByVal colDef As ColumnDefinition, ByVal dependsOnControlName As String)
            Dim compositor As ComponentAttributeGroup
            Dim componentAttributeGroupList As IList

            Dim arrList As New ArrayList(2)
            ' Selects controls whose ControlToUpdate names dependsOnControlName. They are deleted
            ' on UnLink or a true column delete, and their FieldValue is set to the new display
            ' name on a rename. colDef is not read.
            arrList.Add(New NameValuePair("ControlToUpdate", dependsOnControlName))
            componentAttributeGroupList = CompDef.SelectCompositors(arrList)
            For Each compositor In componentAttributeGroupList
                If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.UnLink Then
                    Dim cdfChange As CDFChange
                    cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), "", "", CDFChange.ChangeType.Any)
                    CDFChangesCache.Add(cdfChange)
                ElseIf tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                    If colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Delete AndAlso colChange.IsColumnRenamed = False Then
                        Dim cdfChange As CDFChange
                        cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), "", "", CDFChange.ChangeType.Any)
                        CDFChangesCache.Add(cdfChange)
                    ElseIf colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                        Dim cdfChange As CDFChange
                        cdfChange = New CDFChange(CDFChange.ChangeAction.Update, compositor.GetAttribute("Name"), "FieldValue", colChange.DisplayName.NewValue, CDFChange.ChangeType.Any)
                        CDFChangesCache.Add(cdfChange)
                    End If
                End If
            Next
        End Sub
        Private Sub MigrateCompositorsWithInternalUseTableAndField(ByVal tableMgr As TableSchemaManager, ByVal colChange As ColumnSchemaChanges, ByVal colDef As ColumnDefinition)
            Dim compositor As ComponentAttributeGroup
            Dim arrList As New ArrayList(2)
            Dim componentAttributeGroupList As IList
            ' Mirrors MigrateCompositorsWithTableField for the InternalUse:Table and
            ' InternalUse:Field keys, without the dependant handling. On ReLink, only compositors
            ' that also carry InternalUse:Field are changed.
            arrList.Add(New NameValuePair("InternalUse:Table", tableMgr.TableName))
            If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                Dim columnName As String = colChange.ColumnName
                If colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                    columnName = colChange.DisplayName.CurrentValue
                End If
                arrList.Add(New NameValuePair("InternalUse:Field", columnName))
            End If

            componentAttributeGroupList = CompDef.SelectCompositors(arrList)
            For Each compositor In componentAttributeGroupList
                If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.UnLink Then
                    Dim cdfChange As CDFChange
                    ' An Any-type Delete of InternalUse:Table removes the control in Migrate.
                    cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), "InternalUse:Table", "", CDFChange.ChangeType.Any)
                    CDFChangesCache.Add(cdfChange)
                    If compositor.IsAttributePresent("InternalUse:Field") OrElse compositor.IsPropertyExists("InternalUse:Field") Then
                        cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), "InternalUse:Field", "", CDFChange.ChangeType.Any)
                        CDFChangesCache.Add(cdfChange)
                    End If
                ElseIf tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                    If colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Delete AndAlso colChange.IsColumnRenamed = False Then
                        If compositor.IsAttributePresent("InternalUse:Field") OrElse compositor.IsPropertyExists("InternalUse:Field") Then
                            Dim cdfChange As CDFChange
                            cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), "InternalUse:Field", "", CDFChange.ChangeType.Any)
                            CDFChangesCache.Add(cdfChange)
                        End If
                    ElseIf colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                        If compositor.IsAttributePresent("InternalUse:Field") OrElse compositor.IsPropertyExists("InternalUse:Field") Then
                            Dim cdfChange As CDFChange
                            cdfChange = New CDFChange(CDFChange.ChangeAction.Update, compositor.GetAttribute("Name"), "InternalUse:Field", colChange.DisplayName.NewValue, CDFChange.ChangeType.Any)
                            CDFChangesCache.Add(cdfChange)
                        End If
                    End If
                End If
            Next
        End Sub
        Private Sub MigrateCompositorsWithInternalUsePopulate(ByVal tableMgr As TableSchemaManager, ByVal colChange As ColumnSchemaChanges, ByVal colDef As ColumnDefinition)
            Dim compositor As ComponentAttributeGroup
            Dim arrList As New ArrayList(2)
            Dim componentAttributeGroupList As IList
            ' Selects by InternalUse:PopulateFrom and, on ReLink, also by
            ' InternalUse:PopulateValue, using the old name for a rename.
            arrList.Add(New NameValuePair("InternalUse:PopulateFrom", tableMgr.TableName))
            If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                Dim columnName As String = colChange.ColumnName
                If colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                    columnName = colChange.DisplayName.CurrentValue
                End If
                arrList.Add(New NameValuePair("InternalUse:PopulateValue", columnName))
            End If
            componentAttributeGroupList = CompDef.SelectCompositors(arrList)
            For Each compositor In componentAttributeGroupList
                If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.UnLink Then
                    Dim cdfChange As CDFChange
                    ' The PopulateFrom deletion goes to the main cache and removes the control.
                    ' The PopulateValue entries go to ControlsWithPopulateAttributes, where
                    ' Migrate only sets the value.
                    cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), "InternalUse:PopulateFrom", "", CDFChange.ChangeType.Any)
                    CDFChangesCache.Add(cdfChange)
                    If compositor.IsAttributePresent("InternalUse:PopulateValue") OrElse compositor.IsPropertyExists("InternalUse:PopulateValue") Then
                        cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), "InternalUse:PopulateValue", "", CDFChange.ChangeType.Any)
                        ControlsWithPopulateAttributes.Add(cdfChange)
                    End If
                ElseIf tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                    If colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Delete AndAlso colChange.IsColumnRenamed = False Then
                        If compositor.IsAttributePresent("InternalUse:PopulateValue") OrElse compositor.IsPropertyExists("InternalUse:PopulateValue") Then
                            Dim cdfChange As CDFChange
                            cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), "InternalUse:PopulateValue", "", CDFChange.ChangeType.Any)
                            ControlsWithPopulateAttributes.Add(cdfChange)
                        End If
                    ElseIf colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                        If compositor.IsAttributePresent("InternalUse:PopulateValue") OrElse compositor.IsPropertyExists("InternalUse:PopulateValue") Then
                            Dim cdfChange As CDFChange
                            cdfChange = New CDFChange(CDFChange.ChangeAction.Update, compositor.GetAttribute("Name"), "InternalUse:PopulateValue", colChange.DisplayName.NewValue, CDFChange.ChangeType.Any)
                            ControlsWithPopulateAttributes.Add(cdfChange)

                        End If
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Replaces a match only when it is exactly the old name, or the old name followed by
        ''' DefaultValue. Any other token comes back unchanged, including one wrapped in quotes or
        ''' led by a dot, because the match then includes that character.
        ''' </summary>
        Private Function ReplaceFieldNameMethod(ByVal match As Match) As String
            If match.Value = _OldFieldName + "DefaultValue" Then
                Return _NewFieldName + "DefaultValue"
            ElseIf match.Value = _OldFieldName Then
                Return _NewFieldName
            Else
                Return match.Value
            End If
        End Function
        Public Function ChangeDatabaseFieldInFormula(ByVal formula As String, ByVal oldfieldname As String, ByVal newfieldname As String) As String
            '\w+ matches any word character in the set [a-zA-Z_0-9]
            '[\.|\""]? matches . character or " character. "?" quantifier matches the preceeding character/class/group zero or one times.
            'The period is escaped because otherwise, it matches any character.
            'The square brackets [ ] are used for defining a character class. Inside square brackets, 
            'special characters like . and * are treated as literals, 
            'meaning they match just the period and asterisk characters, instead of having their special meaning.
            Dim fieldpatternRegex As String = "[\.|\""]?\w+[\.|\""]?"
            ' Set before Regex.Replace because the evaluator reads them. Two concurrent calls on
            ' one instance would share these fields.
            _OldFieldName = oldfieldname
            _NewFieldName = newfieldname
            ' Example: for Orders.Price * 2 with Price renamed to Cost, the matches are Orders.,
            ' Price and 2. Only Price equals the old name, so the result is Orders.Cost * 2.
            ' PriceDefaultValue becomes CostDefaultValue, while Prices is left as it is.
            formula = Regex.Replace(formula, fieldpatternRegex, AddressOf ReplaceFieldNameMethod)
            Return formula
        End Function

        Private Sub MigrateFormula(ByVal tableMgr As TableSchemaManager, ByVal colChange As ColumnSchemaChanges, ByVal colDef As ColumnDefinition)
            Dim compositorlist As IList

            ' Only ReLink renames act, and only on compositors whose TableName is the relinked
            ' table. Every passthrough key containing Formula, in any case, is rewritten.
            compositorlist = CompDef.GetCompositors("")
            For Each compositor As ComponentAttributeGroup In compositorlist
                If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                    If colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                        If compositor.TableName = tableMgr.TableName Then
                            Dim dictEntry As DictionaryEntry
                            For Each dictEntry In compositor.PassthroughList
                                If dictEntry.Key.ToString().IndexOf("Formula", StringComparison.OrdinalIgnoreCase) >= 0 Then
                                    ' Under Option Strict Off, the value is converted to
                                    ' PassthroughValue at run time.
                                    Dim pasthroughvalueobject As PassthroughValue = dictEntry.Value
                                    Dim formulacontent As String = pasthroughvalueobject.Value
                                    Dim formulakey As String = dictEntry.Key.ToString()
                                    Dim tempformulacontent As String = formulacontent
                                    ' If an earlier rename in this scan already queued a rewrite
                                    ' for this compositor and key, that text becomes the input and
                                    ' the older entry is removed, so renames stack. Example: A + C
                                    ' with A renamed to B queues B + C; a later rename of C to D
                                    ' reads B + C, removes it and queues B + D.
                                    Dim col As System.Collections.ICollection = CDFFormulaChangeCache.Values()
                                    Dim etor As IEnumerator
                                    Dim index As Integer = 0
                                    etor = col.GetEnumerator()
                                    While etor.MoveNext()
                                        Dim tempchange As CDFChange
                                        tempchange = etor.Current()
                                        If tempchange.CompositorName = compositor.Name AndAlso tempchange.CompositorSelectionCriteria = formulakey Then
                                            tempformulacontent = tempchange.NewValue
                                            CDFFormulaChangeCache.Remove(index)
                                        End If
                                        index = index + 1
                                    End While

                                    Dim returnedstring As String = ChangeDatabaseFieldInFormula(tempformulacontent, colChange.DisplayName.CurrentValue, colChange.DisplayName.NewValue)

                                    ' The comparison is against the file's original text. A rename
                                    ' back to the original therefore leaves no entry, since the
                                    ' older one was already removed.
                                    If returnedstring <> formulacontent Then
                                        Dim cdfChange As CDFChange
                                        cdfChange = New CDFChange(CDFChange.ChangeAction.Update, compositor.Name, dictEntry.Key.ToString(), returnedstring, CDFChange.ChangeType.Any)
                                        CDFFormulaChangeCache.Add(cdfChange)
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Next
        End Sub

        Private Sub MigrateCompositorsWithText(ByVal tableMgr As TableSchemaManager, ByVal colChange As ColumnSchemaChanges, ByVal colDef As ColumnDefinition)
            Dim compositor As ComponentAttributeGroup
            Dim columnName As String
            ' UnLink uses the column's UniqueName. ReLink uses the column name, or the old display
            ' name for a rename.
            If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.UnLink Then
                columnName = colDef.UniqueName
            ElseIf tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                columnName = colChange.ColumnName
                If colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                    columnName = colChange.DisplayName.CurrentValue
                End If
            End If

            Dim pdText As String
            ' The search text has the form "%LANRODEX_DEFAULT%", then the table name after
            ' NamingPolicy.SubstituteNonAlphaNumericSpace with '_', then "%", then the column.
            ' Only controls whose Text equals that string exactly are selected. For a rename the
            ' old name is used to find them.
            pdText = "%LANRODEX_DEFAULT%" & NamingPolicy.SubstituteNonAlphaNumericSpace(tableMgr.TableName, "_"c) & "%" & columnName
            Dim arrList As New ArrayList(1)
            Dim componentAttributeGroupList As IList
            arrList.Add(New NameValuePair("Text", pdText))
            componentAttributeGroupList = CompDef.SelectCompositors(arrList)
            For Each compositor In componentAttributeGroupList
                If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.UnLink Then
                    Dim cdfChange As CDFChange
                    ' An Any-type Delete of Text removes the control in Migrate.
                    cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), "Text", "", CDFChange.ChangeType.Any)
                    CDFChangesCache.Add(cdfChange)
                ElseIf tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                    If colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Delete AndAlso colChange.IsColumnRenamed = False Then
                        Dim cdfChange As CDFChange
                        cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), "Text", "", CDFChange.ChangeType.Any)
                        CDFChangesCache.Add(cdfChange)
                    ElseIf colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                        ' For a rename, the Text is rebuilt in the same form with the new name.
                        pdText = "%LANRODEX_DEFAULT%" & NamingPolicy.SubstituteNonAlphaNumericSpace(tableMgr.TableName, "_"c) & "%" & colChange.DisplayName.NewValue
                        Dim cdfChange As CDFChange
                        cdfChange = New CDFChange(CDFChange.ChangeAction.Update, compositor.GetAttribute("Name"), "Text", pdText, CDFChange.ChangeType.Any)
                        CDFChangesCache.Add(cdfChange)
                    End If
                End If
            Next
        End Sub
        Private Sub MigrateCompositorsWithFields(ByVal tableMgr As TableSchemaManager, ByVal colChange As ColumnSchemaChanges, ByVal colDef As ColumnDefinition)
            Dim compositor As ComponentAttributeGroup
            Dim componentAttributeGroupList As ArrayList
            Dim arrList As New ArrayList(2)
            arrList.Add(New NameValuePair("InternalUse:Table", tableMgr.TableName))
            componentAttributeGroupList = New ArrayList
            ' Controls matched by InternalUse:Table and by Table are appended into one list, so a
            ' control carrying both keys is visited twice.
            componentAttributeGroupList.AddRange(CompDef.SelectCompositors(arrList))
            arrList = New ArrayList(2)
            arrList.Add(New NameValuePair("Table", tableMgr.TableName))
            componentAttributeGroupList.AddRange(CompDef.SelectCompositors(arrList))
            For Each compositor In componentAttributeGroupList
                If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.UnLink Then
                    Dim cdfChange As CDFChange
                    ' The Any-type Delete of InternalUse:Table removes the control in Migrate,
                    ' even for a control matched only by Table.
                    cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), "InternalUse:Table", "", CDFChange.ChangeType.Any)
                    CDFChangesCache.Add(cdfChange)
                    If compositor.IsAttributePresent("Fields") OrElse compositor.IsPropertyExists("Fields") Then
                        cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), "Fields", "", CDFChange.ChangeType.Any)
                        CDFChangesCache.Add(cdfChange)
                    End If
                ElseIf tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                    ' For a delete that belongs to a rename, Exit Sub leaves the whole method, not
                    ' just this compositor.
                    If colChange.IsColumnRenamed AndAlso colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Delete Then
                        Exit Sub
                    End If
                    Dim fieldstring As String = ""
                    Dim fieldPresent As Boolean = False
                    If compositor.IsAttributePresent("Fields") Then
                        fieldstring = compositor.GetAttribute("Fields")
                        fieldPresent = True
                    ElseIf compositor.IsPropertyExists("Fields") Then
                        fieldstring = compositor.GetPropertyString("Fields", False)
                        fieldPresent = True
                    End If
                    If fieldPresent AndAlso Not fieldstring Is Nothing AndAlso fieldstring.Trim() <> "" Then
                        ' Fields is a comma list compared with String.Equals, so matching is
                        ' exact, with no trimming and case-sensitive. Example: Id,Name,Price with
                        ' Name deleted gives Id,Price; with Name renamed to FullName it gives
                        ' Id,FullName,Price.
                        Dim fields() As String = Split(fieldstring, ",")
                        Dim newfieldstring As String = ""
                        For Each field As String In fields
                            If colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Delete Then
                                If Not field.Equals(colChange.ColumnName) Then
                                    If newfieldstring.Length > 0 Then
                                        newfieldstring = newfieldstring + ","
                                    End If
                                    newfieldstring = newfieldstring + field
                                End If
                            ElseIf colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                                If field.Equals(colChange.DisplayName.CurrentValue) Then
                                    If newfieldstring.Length > 0 Then
                                        newfieldstring = newfieldstring + ","
                                    End If
                                    newfieldstring = newfieldstring + colChange.DisplayName.NewValue
                                Else
                                    If newfieldstring.Length > 0 Then
                                        newfieldstring = newfieldstring + ","
                                    End If
                                    newfieldstring = newfieldstring + field
                                End If
                            End If
                        Next

                        ' Add and Change leave newfieldstring empty but queue nothing, because of
                        ' this check.
                        If colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Delete OrElse _
                        colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then

                            ' An empty result becomes an Any-type Delete, after which Migrate
                            ' strips only Fields and FieldSelectionType from a Table and removes
                            ' other control types. A rename queues an Update even if no field
                            ' matched, carrying the same list.
                            If newfieldstring.Length > 0 Then
                                Dim cdfChange As CDFChange
                                cdfChange = New CDFChange(CDFChange.ChangeAction.Update, compositor.GetAttribute("Name"), "Fields", newfieldstring, CDFChange.ChangeType.Any)
                                CDFChangesCache.Add(cdfChange)
                            Else
                                Dim cdfChange As CDFChange
                                cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), "Fields", newfieldstring, CDFChange.ChangeType.Any)
                                CDFChangesCache.Add(cdfChange)
                            End If
                        End If
                    End If

                End If
            Next
        End Sub

        Private Sub MigrateCompositorsWithAdvancedFilter(ByVal tableMgr As TableSchemaManager, ByVal colChange As ColumnSchemaChanges, ByVal colDef As ColumnDefinition)
            Dim compositor As ComponentAttributeGroup
            If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                ' For ReLink only; a delete that is part of a rename returns at once. For Table
                ' controls whose query definition uses the table and names the column,
                ' ShouldDeleteQueryDefinition decides whether the whole definition is queued for
                ' clearing.
                If colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Delete AndAlso colChange.IsColumnRenamed = True Then
                    Return
                End If
                Dim arrList As New ArrayList(2)
                arrList.Add(New NameValuePair("Table", tableMgr.TableName))
                Dim componentAttributeGroupList As IList = CompDef.SelectCompositors(arrList)
                For Each compositor In componentAttributeGroupList
                    If compositor.HasQueryDefinition() AndAlso QueryDefinitionContainsTable(compositor.GetQueryDefinition(), tableMgr) Then
                        Dim columnName As String = colChange.ColumnName
                        If colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                            columnName = colChange.DisplayName.CurrentValue
                        End If
                        If QueryDefinitionContainsColumn(compositor.GetQueryDefinition(), tableMgr, columnName) AndAlso ShouldDeleteQueryDefinition(colChange) Then
                            Dim cdfChange As CDFChange
                            cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), "QueryDefinition", "", CDFChange.ChangeType.AdvancedQuery)
                            CDFChangesCache.Add(cdfChange)
                        End If
                    End If
                Next
            End If
        End Sub
        Private Sub MigrateForeignKeyQueries(ByVal tableMgr As TableSchemaManager, ByVal colChange As ColumnSchemaChanges, ByVal colDef As ColumnDefinition)
            Dim compositor As ComponentAttributeGroup
            Dim columnName As String
            If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.UnLink Then
                columnName = colDef.UniqueName
            ElseIf tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                columnName = colChange.ColumnName
                If colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                    columnName = colChange.DisplayName.CurrentValue
                End If
            End If
            ' Every compositor returned for Nothing criteria is checked for queries. A query
            ' hashtable without ForeignKeyName is skipped.
            Dim componentAttributeGroupList As IList = CompDef.SelectCompositors(Nothing)
            For Each compositor In componentAttributeGroupList
                If compositor.HasQuerys() Then
                    Dim querysList As ArrayList = compositor.GetQuerys()
                    Dim queryentry As Hashtable
                    For Each queryentry In querysList
                        If queryentry.Contains("ForeignKeyName") = False Then
                            Continue For
                        End If
                        If queryentry.Contains("LeftQueryContent") Then
                            Dim leftqueryContent As Hashtable = queryentry("LeftQueryContent")
                            Dim prefix As String
                            Dim suffix As String
                            Dim type As String
                            ' Missing keys leave type, prefix and suffix as Nothing, which VB
                            ' string comparison treats as empty, so such queries fail the test.
                            If leftqueryContent.Contains("Type") Then
                                type = leftqueryContent("Type").ToString()
                            End If
                            If leftqueryContent.Contains("Prefix") Then
                                prefix = leftqueryContent("Prefix").ToString()
                            End If
                            If leftqueryContent.Contains("Suffix") Then
                                suffix = leftqueryContent("Suffix").ToString()
                            End If
                            ' The left side matches a TableField content whose Prefix is the table
                            ' name and whose Suffix is the column.
                            If type = "TableField" AndAlso prefix = tableMgr.TableName AndAlso suffix = columnName Then
                                If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.UnLink Then
                                    Dim cdfChange As CDFChange
                                    ' CompositorSelectionCriteria carries the foreign key name,
                                    ' and the entry type tells Migrate which side to change.
                                    cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), queryentry("ForeignKeyName").ToString, "", CDFChange.ChangeType.QueryLeft)
                                    CDFChangesCache.Add(cdfChange)
                                ElseIf tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                                    If colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Delete AndAlso colChange.IsColumnRenamed = False Then
                                        Dim cdfChange As CDFChange
                                        cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), queryentry("ForeignKeyName").ToString, "", CDFChange.ChangeType.QueryLeft)
                                        CDFChangesCache.Add(cdfChange)
                                    ElseIf colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                                        Dim cdfChange As CDFChange
                                        cdfChange = New CDFChange(CDFChange.ChangeAction.Update, compositor.GetAttribute("Name"), queryentry("ForeignKeyName").ToString, colChange.DisplayName.NewValue, CDFChange.ChangeType.QueryLeft)
                                        CDFChangesCache.Add(cdfChange)
                                    End If
                                End If
                            End If
                        End If
                        If queryentry.Contains("RightQueryContent") Then
                            Dim rightqueryContent As Hashtable = queryentry("RightQueryContent")
                            Dim prefix As String
                            Dim suffix As String
                            Dim type As String
                            If rightqueryContent.Contains("Type") Then
                                type = rightqueryContent("Type").ToString()
                            End If
                            If rightqueryContent.Contains("Prefix") Then
                                prefix = rightqueryContent("Prefix").ToString()
                            End If
                            If rightqueryContent.Contains("Suffix") Then
                                suffix = rightqueryContent("Suffix").ToString()
                            End If
                            ' The right side matches a Control content named after the table's
                            ' code name plus RecordControl or TableControl; for code name Orders
                            ' that is OrdersRecordControl or OrdersTableControl.
                            If type = "Control" AndAlso (prefix = tableMgr.CurrentlyLinkedTableDefintion.TableCodeName + "RecordControl" Or prefix = tableMgr.CurrentlyLinkedTableDefintion.TableCodeName + "TableControl") AndAlso suffix = columnName Then
                                If tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.UnLink Then
                                    Dim cdfChange As CDFChange
                                    cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), queryentry("ForeignKeyName").ToString, "", CDFChange.ChangeType.QueryRight)
                                    CDFChangesCache.Add(cdfChange)
                                ElseIf tableMgr.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                                    If colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Delete AndAlso colChange.IsColumnRenamed = False Then
                                        Dim cdfChange As CDFChange
                                        cdfChange = New CDFChange(CDFChange.ChangeAction.Delete, compositor.GetAttribute("Name"), queryentry("ForeignKeyName").ToString, "", CDFChange.ChangeType.QueryRight)
                                        CDFChangesCache.Add(cdfChange)
                                    ElseIf colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                                        Dim cdfChange As CDFChange
                                        cdfChange = New CDFChange(CDFChange.ChangeAction.Update, compositor.GetAttribute("Name"), queryentry("ForeignKeyName").ToString, colChange.DisplayName.NewValue, CDFChange.ChangeType.QueryRight)
                                        CDFChangesCache.Add(cdfChange)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        End Sub

        Private Function QueryDefinitionContainsTable(ByVal queryDef As QueryDefinition, ByVal tableMgr As TableSchemaManager) As Boolean
            ' True when any alias maps to the table name, compared ordinally and case-sensitively.
            Dim aliasList As IDictionary = queryDef.GetAllTableAliases
            Dim nextAlias As String
            If Not aliasList Is Nothing Then
                For Each nextAlias In aliasList.Values
                    If nextAlias.Equals(tableMgr.TableName) Then
                        Return True
                    End If
                Next
            End If
            Return False
        End Function

        Private Function QueryDefinitionContainsColumn(ByVal queryDef As QueryDefinition, ByVal tableMgr As TableSchemaManager, ByVal columnName As String) As Boolean
            Dim whereClause As IDictionary
            Dim i As Integer
            ' Where clauses are read by index from 1 to Count, and each operand's alias is
            ' resolved through tableAliases. A clause matches when its field, or an operand of
            ' type FieldReference, belongs to the table and names the column.
            For i = 1 To queryDef.whereClauses.Count
                whereClause = queryDef.GetWhereClause(i)
                Dim leftOperand As String = whereClause.Item("Field")
                Dim leftAlias As String = SchemaManager.ExtractTableAliasFromLeftOperand(leftOperand)
                If tableMgr.TableName.Equals(queryDef.tableAliases(leftAlias)) Then
                    Dim leftCol As String = SchemaManager.ExtractFieldFromLeftOperand(leftOperand)
                    If columnName.Equals(leftCol) Then
                        Return True
                    Else
                        ' Also matches a column given in qualified form. Example: columnName
                        ' Orders.Total with leftCol Total gives IndexOf(.Total) of 6, which is
                        ' above 0, so the result is True. A dot at position 0 does not count.
                        If columnName.IndexOf("." & leftCol) > 0 Then
                            Return True
                        End If
                    End If
                End If
                Dim rightOperandType As String = whereClause.Item("Operand.Type")
                If Not rightOperandType Is Nothing AndAlso rightOperandType.Equals("FieldReference") Then
                    Dim rightOperandValue As String = whereClause.Item("Operand.Value")
                    Dim rightAlias As String = SchemaManager.ExtractUniqueFieldValueAliasFromOperandValue(rightOperandValue)
                    If tableMgr.TableName.Equals(queryDef.tableAliases(rightAlias)) Then
                        Dim rightCol As String = SchemaManager.ExtractFieldValueFromOperandValue(rightOperandValue)
                        If columnName.Equals(rightCol) Then
                            Return True
                        Else
                            If columnName.IndexOf("." & rightCol) > 0 Then
                                Return True
                            End If
                        End If
                    End If
                End If
            Next
            Return False
        End Function

        Friend Shared Function GetTablesInQueryDefinition(ByVal queryDef As QueryDefinition) As ArrayList
            ' Returns each table named by an alias once, in first-seen order, or an empty list
            ' when there are no aliases.
            Dim aliasList As IDictionary = queryDef.GetAllTableAliases
            Dim tableList As New ArrayList
            If Not aliasList Is Nothing Then
                For Each nextAlias As String In aliasList.Values
                    If Not tableList.Contains(nextAlias) Then
                        tableList.Add(nextAlias)
                    End If
                Next
            End If
            Return tableList
        End Function

        Private Function ShouldDeleteQueryDefinition(ByVal colChange As ColumnSchemaChanges) As Boolean
            ' Delete and Rename always clear the query, Change clears it only when DatabaseType is
            ' set, and Add and any other action keep it.
            If colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Delete Or _
                colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                Return True
            End If
            If colChange.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Change AndAlso _
            Not IsNothing(colChange.DatabaseType) Then
                Return True
            End If
            Return False
        End Function

        Private Sub MigrateCompositorsWithForeignKeys(ByVal tableMgr As TableSchemaManager)
            Dim compositor As ComponentAttributeGroup
            ' Deleted or renamed foreign keys update ParentIdField on every control bound to the
            ' old key name: it is blanked on delete and set to the new key name on rename. The
            ' ForeignKey type keeps the blank value from deleting the control in Migrate.
            For Each fkeyChange As ForeignKeyChange In tableMgr.FKChanges()
                If fkeyChange.ActionType = ForeignKeyChange.Action.Delete OrElse fkeyChange.ActionType = ForeignKeyChange.Action.Rename Then
                    Dim arrList As New ArrayList(2)
                    arrList.Add(New NameValuePair("ParentIdField", fkeyChange.Name))
                    Dim componentAttributeGroupList As IList = CompDef.SelectCompositors(arrList)
                    For Each compositor In componentAttributeGroupList
                        If fkeyChange.ActionType = ForeignKeyChange.Action.Delete Then
                            Dim cdfChange As CDFChange
                            cdfChange = New CDFChange(CDFChange.ChangeAction.Update, compositor.GetAttribute("Name"), "ParentIdField", "", CDFChange.ChangeType.ForeignKey)
                            CDFChangesCache.Add(cdfChange)
                        ElseIf fkeyChange.ActionType = ForeignKeyChange.Action.Rename Then
                            Dim cdfChange As CDFChange
                            cdfChange = New CDFChange(CDFChange.ChangeAction.Update, compositor.GetAttribute("Name"), "ParentIdField", fkeyChange.NewForeignKey.Name, CDFChange.ChangeType.ForeignKey)
                            CDFChangesCache.Add(cdfChange)
                        End If
                    Next
                End If
            Next
        End Sub


        Friend Function CanPerformChanges() As Boolean
            Dim bCanAccess As Boolean
            Dim tempFileName As String

            ' Access is probed by renaming the file and renaming it back. File.Move throws if the
            ' file is locked or the target name already exists. Example: Edit.xml becomes
            ' Edit.xml.relink.old and then Edit.xml again.
            tempFileName = FilePath & ".relink.old"
            bCanAccess = True
            Try
                ' A denied write returns False without any message from this method. An exception
                ' reports InternalError and returns False.
                If Not PageUtils.IsWriteAllowed(FilePath, False, True, "modified", False) Then
                    Return False
                End If
                File.Move(FilePath, tempFileName)
                File.Move(tempFileName, FilePath)
            Catch ex As Exception
                bCanAccess = False
                Dim mesg As String = "Failed to access file " + FilePath
                SchemaMgr.ReportStatus(New StatusMessage(mesg, StatusMessage.MessageType.InternalError))
            End Try
            Return bCanAccess
        End Function

        Friend Function RollBackChanges() As Boolean
            Dim mesg As String
            Dim bRollbacksuffix As String
            Dim retVal As Boolean

            bRollbacksuffix = FilePath & ".xml"
            Try

                ' Writes the in-memory CompDef back to FilePath. Any exception on the way is
                ' reported as InternalError and turned into False.
                PageUtils.IsWriteAllowed(FilePath, True, False, "saved", False)
                Me.CompDef.PrintToFile(FilePath)
                mesg = "The file " + FilePath + " was rolled back successfully."
                SchemaMgr.ReportStatus(New StatusMessage(mesg, StatusMessage.MessageType.Information))
                retVal = True
            Catch ex As Exception
                retVal = False
                mesg = "Failed to rollback the file " + FilePath
                SchemaMgr.ReportStatus(New StatusMessage(mesg, StatusMessage.MessageType.InternalError))
            End Try
            Return retVal
        End Function

        '-------------------------------------------------------------------------------
        '  This function returns true if cdf file needs to be  changed.
        '-------------------------------------------------------------------------------
        Friend Function MigrationNeeded() As Boolean
            ' True when any of the four caches holds an entry, including the OrderSort universal
            ' entries that Migrate does not apply.
            Return CDFChangesCache.Values().Count > 0 Or CDFChangesUniversalCache.Values.Count > 0 Or _
                CDFFormulaChangeCache.Values().Count > 0 Or ControlsWithPopulateAttributes.Values().Count > 0
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' The hash follows the path, so two managers for the same file hash alike.
            Return FilePath.GetHashCode()
        End Function

        Private Sub ReportStatus(ByVal status As StatusMessage)
            SchemaMgr.ReportStatus(status)
        End Sub

        '-------------------------------------------------------------------------------------------
        '   Dispose the in-memory objects that were created by this object
        '-------------------------------------------------------------------------------------------
        Friend Sub Dispose() Implements IDisposable.Dispose
            ' Only SchemaMgr and the main cache are released; the other caches and CompDef remain.
            ' After this, ReportStatus and the scans throw because those fields are Nothing.
            SchemaMgr = Nothing
            If Not CDFChangesCache Is Nothing Then
                CDFChangesCache.Clear()
                CDFChangesCache = Nothing
            End If
        End Sub

        Private Shared Function GetPageFilePath(ByVal xmlFile As String) As String
            ' Nothing or blank input returns Nothing.
            If xmlFile Is Nothing OrElse xmlFile.Trim() = "" Then
                Return Nothing
            End If
            Dim pageFile As String = xmlFile
            ' Maps the XML path to a sibling .aspx or .ascx page if one exists. Replace changes
            ' every .xml in the path, not only the extension. Example: Pages\Edit.xml with
            ' Pages\Edit.aspx present gives Edit.aspx, and with neither page present it gives
            ' Edit.xml.
            If File.Exists(xmlFile.Replace(".xml", ".aspx")) Then
                pageFile = xmlFile.Replace(".xml", ".aspx")
            ElseIf File.Exists(xmlFile.Replace(".xml", ".ascx")) Then
                pageFile = xmlFile.Replace(".xml", ".ascx")
            End If
            ' Keeps only the text after the last backslash. Because the test is IndexOf greater
            ' than 0, a path whose only backslash is at position 0 is returned unchanged.
            If pageFile.IndexOf("\") > 0 Then
                pageFile = pageFile.Substring(pageFile.LastIndexOf("\") + 1)
            End If
            Return pageFile
        End Function
    End Class

End Namespace
