' Provides the search step of the page builder wizard, where the user picks a search operator,
' sets case sensitivity and orders the search fields. All settings live on the shared
' PageBuilderWizardDialog.Instance: InitializeUI seeds the controls from it, and the two event
' handlers write every user change straight back to it. InitializeUI runs from the constructor and
' again from OnShowStep while IsInitialized is False. GetSearchList turns Instance.SearchList into
' column names, qualified with the table name only when several tables are in use.
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.TagBinder

Namespace DesignerUI
    Partial Friend Class SearchStep

        Private _searchFields As ArrayList

        Friend Sub New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            InitializeUI()

        End Sub

        Protected ReadOnly Property CurrentPanel() As PanelControl
            Get
                ' The cast throws InvalidCastException if the hosting wizard is not a
                ' ConfigureWizard.
                Return CType(CurrentWizard, ConfigureWizard).CurrentPanelControl
            End Get
        End Property

        Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
            MyBase.OnShowStep(e)
            ' This retries setup when the step is shown while IsInitialized is still False, so the
            ' step is ready even if setup did not finish at construction.
            If IsInitialized = False Then
                InitializeUI()
            End If
        End Sub


        Friend Sub InitializeUI()
            Try
                ' CurrentWizard can be Nothing here, so every use of it in this method checks
                ' first.
                If IsNothing(CurrentWizard) = False Then
                    CurrentWizard.Cursor = Cursors.WaitCursor
                End If
                SuspendLayout()

                If IsNothing(_searchFields) = True Then
                    _searchFields = New ArrayList()
                End If

                PageBuilderOrderedFieldSelector1.Initialize()
                ' The operator list is filled only while the combo is empty, so showing the step
                ' again neither duplicates the items nor resets the user's choice. Setting Checked
                ' raises CheckedChanged, which only writes the same value back to Instance.
                If cmbOperator.Items.Count = 0 Then
                    PopulateSearchFilterOperatorList(PageBuilderWizardDialog.Instance.SearchOperator, cmbOperator)
                    cbxCaseSensitive.Checked = PageBuilderWizardDialog.Instance.SearchIsCaseSensitive
                End If

                If IsNothing(CurrentWizard) = False Then
                    CurrentWizard.FinishEnabled = True
                End If
                ResumeLayout(True)
            Catch ex As Exception
                WizardUtils.ShowError(Me, CurrentWizardDialog.Text, ex.Message)
            Finally
                ' Restoring the cursor in Finally keeps it from staying as a wait cursor after an
                ' error.
                If IsNothing(CurrentWizard) = False Then
                    CurrentWizard.Cursor = Cursors.Default
                End If
            End Try

        End Sub

        Protected Sub PopulateSearchFilterOperatorList(ByVal initialOperatorValue As String, ByVal operatorList As ComboBox)
            ' Each item pairs a display phrase with the operator key that the SelectedValueChanged
            ' handler stores in Instance.SearchOperator.
            Dim listItems As New ArrayList(50)

            listItems.Add(New DropDownListItemProperties("contains", "Contains"))
            listItems.Add(New DropDownListItemProperties("is equal to", "Equals"))
            listItems.Add(New DropDownListItemProperties("starts with", "Starts_With"))
            listItems.Add(New DropDownListItemProperties("ends with", "Ends_With"))

            ' The operator saved in Instance is passed in so that the matching item can be
            ' preselected.
            TagBinderBase.PopulateDropDownList(initialOperatorValue, listItems, operatorList, True, False, False)
        End Sub

        Friend Sub UpdateSearchInfo()
            Dim searchFieldName As String
            Dim searchField As String
            Dim searchFieldWithoutTableName As String
            Dim searchFieldToUse As String
            Dim tableName As String

            ' Without a search table there are no fields to process, so the method returns at
            ' once.
            If PageBuilderWizardDialog.Instance.SearchTable Is Nothing Then
                Return
            End If

            searchFieldName = ""
            For Each searchField In PageBuilderWizardDialog.Instance.SearchList
                tableName = GetTableNameFromTableAndFieldName(searchField)
                searchFieldWithoutTableName = GetFieldNameFromTableAndFieldName(searchField)
                searchFieldToUse = searchFieldWithoutTableName
                If PageBuilderWizardDialog.Instance.MultipleTablesUsed() = True Then
                    searchFieldToUse = tableName & "." & searchFieldWithoutTableName
                End If
                ' The first field is added without a separator and each later one with a leading
                ' comma. For example, fields Id and Date from table Orders give "Id,Date" with one
                ' table and "Orders.Id,Orders.Date" with several.
                searchFieldName = CStr(searchFieldName & IIf(searchFieldName = "", searchFieldToUse, "," & searchFieldToUse))
            Next
        End Sub

        Friend Function GetSearchList() As ArrayList
            Dim returnList As ArrayList = New ArrayList()
            Dim searchFieldName As String
            Dim searchField As String
            Dim searchFieldWithoutTableName As String
            Dim searchFieldToUse As String
            Dim tableName As String

            ' An empty list, never Nothing, is returned when no search table is set.
            If PageBuilderWizardDialog.Instance.SearchTable Is Nothing Then
                Return returnList
            End If

            searchFieldName = ""
            For Each searchField In PageBuilderWizardDialog.Instance.SearchList
                tableName = GetTableNameFromTableAndFieldName(searchField)
                searchFieldWithoutTableName = GetFieldNameFromTableAndFieldName(searchField)
                searchFieldToUse = searchFieldWithoutTableName
                ' For example, field Total from table Orders becomes "Total" with one table and
                ' "Orders.Total" when several tables are used, which keeps the names unambiguous.
                If PageBuilderWizardDialog.Instance.MultipleTablesUsed() = True Then
                    searchFieldToUse = tableName & "." & searchFieldWithoutTableName
                End If
                returnList.Add(searchFieldToUse)
            Next

            Return returnList
        End Function

#Region " EventHandlers "

        Private Sub cmbOperator_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbOperator.SelectedValueChanged
            ' This guard skips a selection that has been cleared, so Instance keeps its last
            ' operator.
            If Not cmbOperator.SelectedItem Is Nothing Then
                PageBuilderWizardDialog.Instance.SearchOperator = cmbOperator.SelectedItem.value
            End If
        End Sub

        Private Sub cbxCaseSensitive_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxCaseSensitive.CheckedChanged
            PageBuilderWizardDialog.Instance.SearchIsCaseSensitive = cbxCaseSensitive.Checked
        End Sub

#End Region

    End Class
End Namespace
