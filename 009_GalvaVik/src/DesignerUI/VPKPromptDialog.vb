' Lets the user choose which columns of the wizard's tables serve as virtual primary keys. On OK,
' every column of every table in DBTables is compared with the field selector's choice. A selected
' column is flagged as primary key and user-set virtual primary key wherever it already exists,
' first in ColumnDefs and then in RequiredButUnselectedColumns, and is added to the latter if it
' is in neither. An unselected column loses those flags in ColumnDefs, or is dropped from
' RequiredButUnselectedColumns. Cancel, and the window's close box routed through it, calls
' CancelVPKAction on the selector instead.
Option Explicit On 
Option Strict On

Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement

Namespace DesignerUI
    Friend Class VPKPromptDialog

        Friend Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call
            PageBuilderOrderedFieldSelector1.SetWarningText("Note: Not all database field types may be used as primary keys.", 350)
        End Sub

        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
            Dim colDef As ColumnDefinition
            Dim appinfoCol As AliasColumnDefinition
            Dim tblDef As XmlTableDefinition
            Dim tblAndTableEntry As DictionaryEntry
            Dim t As DatabaseTable
            For Each tblAndTableEntry In PageBuilderWizardDialog.Instance.DBTables
                t = CType(tblAndTableEntry.Value, DatabaseTable)

                ' Tables whose definition cannot be found for the current connection are skipped,
                ' so their columns keep their existing flags.
                tblDef = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(t.TableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)
                If Not tblDef Is Nothing Then
                    For Each colDef In tblDef.GetColumns()
                        Dim newCol As AliasColumnDefinition
                        Dim appInfoColDef As AliasColumnDefinition
                        ' Selection is looked up by table alias and column display name, so the
                        ' same table used under two aliases can have different keys.
                        If Not IsNothing(PageBuilderOrderedFieldSelector1) AndAlso PageBuilderOrderedFieldSelector1.IsSelected(t.TableAlias, colDef.DisplayName) Then
                            'This field is a VPK
                            appinfoCol = PageBuilderWizardDialog.Instance.FindColumnDef(t.TableAlias, colDef.DisplayName, PageBuilderWizardDialog.Instance.ColumnDefs, GalvaVik.Designer.Cdf.Generated.SQLOperationType.None)
                            If Not appinfoCol Is Nothing Then
                                appinfoCol.PrimaryKey = True
                                appinfoCol.VirtualPrimayKey(GalvaVik.Designer.XmlDefinition.DataSources.User) = True
                            Else
                                'this column in a selected column was not found among selected columns. See if 
                                'it is part of the unselected columns:
                                appInfoColDef = PageBuilderWizardDialog.Instance.FindColumnDef(t.TableAlias, colDef.DisplayName, PageBuilderWizardDialog.Instance.RequiredButUnselectedColumns, GalvaVik.Designer.Cdf.Generated.SQLOperationType.None)
                                If Not appInfoColDef Is Nothing Then
                                    appInfoColDef.PrimaryKey = True
                                    appInfoColDef.VirtualPrimayKey(GalvaVik.Designer.XmlDefinition.DataSources.User) = True
                                Else
                                    'New VPK column.  Add in:
                                    newCol = New AliasColumnDefinition(colDef)
                                    ' The new column gets the table alias as its alias name only
                                    ' when the query uses more than one table.
                                    If PageBuilderWizardDialog.Instance.MultipleTablesUsed Then
                                        newCol.AliasName = t.TableAlias
                                    End If
                                    newCol.PrimaryKey = True
                                    newCol.VirtualPrimayKey(GalvaVik.Designer.XmlDefinition.DataSources.User) = True
                                    PageBuilderWizardDialog.Instance.RequiredButUnselectedColumns.Add(newCol)
                                End If
                            End If
                        Else
                            'Not a VPK
                            appinfoCol = PageBuilderWizardDialog.Instance.FindColumnDef(t.TableAlias, colDef.DisplayName, PageBuilderWizardDialog.Instance.ColumnDefs, GalvaVik.Designer.Cdf.Generated.SQLOperationType.None)
                            If Not appinfoCol Is Nothing Then
                                appinfoCol.PrimaryKey = False
                                appinfoCol.VirtualPrimayKey(GalvaVik.Designer.XmlDefinition.DataSources.User) = False
                            Else
                                'this column in a un-selected column was not found among selected columns. See if 
                                'it is part of the required but unselected columns:
                                appInfoColDef = PageBuilderWizardDialog.Instance.FindColumnDef(t.TableAlias, colDef.DisplayName, PageBuilderWizardDialog.Instance.RequiredButUnselectedColumns, GalvaVik.Designer.Cdf.Generated.SQLOperationType.None)
                                If Not appInfoColDef Is Nothing Then
                                    'It was found among required but unselected.  Remove because it is no longer a VPK.
                                    PageBuilderWizardDialog.Instance.RequiredButUnselectedColumns.Remove(appInfoColDef)
                                End If
                            End If
                        End If
                    Next
                End If
            Next
            ' The flag is set on every OK, even if no column changed. Close is called without
            ' setting DialogResult.
            PageBuilderWizardDialog.Instance.VPKsSetByUser = True
            Close()
        End Sub

        ''' <summary>
        ''' Cancel asks the selector to undo its pending choice before closing, and leaves the
        ''' wizard's column lists untouched.
        ''' </summary>
        Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
            If Not IsNothing(PageBuilderOrderedFieldSelector1) Then
                PageBuilderOrderedFieldSelector1.CancelVPKAction()
            End If
            Close()
        End Sub

        Private Const WM_SYSCOMMAND As Integer = &H112
        Private Const SC_CLOSE As Integer = &HF060

        ''' <summary>
        ''' The close box sends WM_SYSCOMMAND with SC_CLOSE. The low four bits of WParam are masked
        ''' off before comparing, so &amp;HF062 And &amp;HFFF0 gives &amp;HF060. That click is
        ''' routed through the Cancel button so CancelVPKAction runs, and the message is then passed
        ''' on to the base handler as usual.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            If m.Msg = WM_SYSCOMMAND Then
                Dim id As IntPtr = m.WParam
                Select Case id.ToInt32 And &HFFF0
                    Case SC_CLOSE
                        btnCancel.PerformClick()
                End Select
            End If
            MyBase.WndProc(m)
        End Sub

    End Class
End Namespace
