' Finishes the query step of the page builder wizard by copying the wizard's query choices onto
' the current panel's definition. After base validation, data-source panels that use several
' tables or a virtual table keep the wizard's defaults and stop early. Otherwise the panel gets
' the wizard's query definition, and the tables it names are linked. A panel that is not a data
' source then has its filter queries rebuilt from the parent foreign key. Last, the internal
' DataSource and DataSourceArg properties are synced with the wizard.
Option Strict On
Option Explicit On 

Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Definition
Imports GalvaVik.DesignerUI.Dialogs
Imports System.ComponentModel

Namespace DesignerUI
Friend Class QueryWizardQueryStep

    Inherits QueryStep

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

    End Sub

#End Region

    Public Overrides Sub OnValidateStep(ByVal e As CancelEventArgs)
        MyBase.OnValidateStep(e)
        If e.Cancel Then
            'lets return to again
            Return
        End If
        Dim theWizard As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance

        If theWizard.IsDataSource Then

            If theWizard.MultipleTablesUsed Then
                Return
            End If
            'Use the default created by the Wizard
            If theWizard.TableDefinition.Type = GalvaVik.Designer.Definition.TABLETYPES.VIRTUAL Then
                Return
            End If
        End If
        ' The panel is looked up by the current control name in the page definition.
        Dim panelCBF As Cdf.ComponentAttributeGroup = CurrentWizard.PageCBF.GetCompositor(CurrentWizard.CurrentControlName, False)
        panelCBF.QueryDefinition = theWizard.QueryDef
        ' Add Linked Tables
        If IsNothing(panelCBF.QueryDefinition) = False AndAlso Not IsNothing(panelCBF.QueryDefinition) Then
            ' Every table used by the query definition is linked in the wizard so the query can
            ' resolve them.
            Dim tables As ArrayList = CDFFileMigrationManager.GetTablesInQueryDefinition(panelCBF.QueryDefinition)
            theWizard.EnsureAllTablesAreLinked(tables)
        End If

        If Not CurrentWizardDialog.IsDataSource Then
            ' Existing queries are cleared before rebuilding, even when no parent key exists or
            ' the panel is not edited.
            panelCBF.RemoveQuerys()

            'Query in case the panel has parent Panel
            If Not theWizard.ParentForeignKey Is Nothing Then
                Dim aFK As ForeignKeyColumn
                If Not theWizard.ParentForeignKey.IsParentChildRelationship Then
                    ' When the key is not a parent-child relationship, each filter uses the parent
                    ' table and parent column, matched to the child column name on the parent
                    ' control.
                    theWizard.EnsureAllTablesAreLinked(New ArrayList(New String() {theWizard.ParentForeignKey.FK.ChildTableName}))
                    For Each aFK In theWizard.ParentForeignKey.FK.Columns
                        Dim relName As String = ""
                        Dim tname As String = theWizard.ParentForeignKey.FK.ParentTable
                        Dim fname As String = aFK.ParentName
                        ' With more than one DB table, the relation name gets a child-table
                        ' prefix, the table becomes the query name, and the field is qualified;
                        ' for child "Orders", key "FK1" and column "CustId", this gives
                        ' "Orders_FK1", the query name and "Orders.CustId".
                        If theWizard.DBTables.Count > 1 Then
                            relName = theWizard.ParentForeignKey.FK.ChildTable.TableName & "_"
                            tname = theWizard.QueryName
                            fname = (theWizard.ParentForeignKey.FK.ChildTableName & "." & fname)
                        End If
                        If theWizard.CurrentWizardType <> PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
                            If theWizard.IsPanelEdited Then
                                panelCBF.AddQuery(relName & theWizard.ParentForeignKey.FK.Name, _
                                                    tname, fname, _
                                                    theWizard.ParentForeignKey.ParentControlName, aFK.Name)
                            End If
                        End If
                    Next
                Else
                    ' In a parent-child relationship the roles swap: the filter uses the child
                    ' table and child column, matched to the parent column name.
                    theWizard.EnsureAllTablesAreLinked(New ArrayList(New String() {theWizard.ParentForeignKey.FK.ChildTableName}))
                    For Each aFK In theWizard.ParentForeignKey.FK.Columns
                        Dim relName As String = ""
                        Dim tname As String = theWizard.ParentForeignKey.FK.ChildTableName
                        Dim fname As String = aFK.Name
                        If theWizard.DBTables.Count > 1 Then
                            relName = theWizard.ParentForeignKey.FK.ChildTable.TableName & "_"
                            tname = theWizard.QueryName
                            fname = (theWizard.ParentForeignKey.FK.ChildTableName & "." & fname)
                        End If
                        If theWizard.CurrentWizardType <> PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
                            If theWizard.IsPanelEdited Then
                                panelCBF.AddQuery(relName & theWizard.ParentForeignKey.FK.Name, _
                                                tname, fname, _
                                                theWizard.ParentForeignKey.ParentControlName, aFK.ParentName)
                            End If
                        End If
                    Next
                End If
            End If
        End If
        'DataSource attributes
        If panelCBF.IsPropertyExists("InternalUse:DataSource", True) = False Then
            panelCBF.AddOrModifyProperty("InternalUse:DataSource", theWizard.DataSource, True)
        Else
            If Not IsNothing(theWizard.DataSource) Then
                If panelCBF.GetPropertyString("InternalUse:DataSource", True, Nothing).Trim <> theWizard.DataSource Then
                    panelCBF.AddOrModifyProperty("InternalUse:DataSource", theWizard.DataSource, True)
                End If
            End If
        End If

        ' Same rule as DataSource above.
        If panelCBF.IsPropertyExists("InternalUse:DataSourceArg", True) = False Then
            panelCBF.AddOrModifyProperty("InternalUse:DataSourceArg", theWizard.DataSourceArg, True)
        Else
            If Not IsNothing(theWizard.DataSourceArg) Then
                If panelCBF.GetPropertyString("InternalUse:DataSourceArg", True, Nothing).Trim <> theWizard.DataSourceArg Then
                    panelCBF.AddOrModifyProperty("InternalUse:DataSourceArg", theWizard.DataSourceArg, True)
                End If
            End If
        End If

        Return
    End Sub



End Class


End Namespace
