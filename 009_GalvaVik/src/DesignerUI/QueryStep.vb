Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Namespace DesignerUI
''' <summary>
''' Wizard step where the user adds conditions that restrict the panel's records; when the step is
''' left, several selected tables without any where clause cancel the move.
''' </summary>
Friend Class QueryStep
    Inherits PageBuilderBaseWizardStep
    Friend Property StepDescriptionText() As String
        Get
            Return lblStepDescription.Text
        End Get
        Set(Value As String)
            lblStepDescription.Text = Value
        End Set
    End Property

#Region " Windows Form Designer generated code "

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    ''' <summary>
    ''' Occcurs when the step is shown, including when the WizardDialog first starts
    '''	and we navigate to the step.  When the WizardDialog first appears (because
    ''' we're dealing with a PageBuilder wizard) then this component will 
    ''' already be initialized.  When we're navigating to the step
    ''' in does not know that it's been initialized.
    ''' </summary>
    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        Try

            MyBase.OnShowStep(e)
            ' The Finally block below restores the default cursor whether or not initialization
            ' throws.
            CurrentWizard.Cursor = Cursors.WaitCursor

            ' Layout is suspended while the query panel rebuilds, and ResumeLayout(True) then lays
            ' the step out once.
            Me.SuspendLayout()

            Call InitializeUI()

            'Enable the finish button
            Me.CurrentWizard.FinishEnabled = True

            Me.EnableOptionalBreadcrumbs(True)

            Me.ResumeLayout(True)

        Catch ex As Exception
            WizardUtils.ShowError(Me, CurrentWizardDialog.Text, ex.Message)
        Finally
            CurrentWizard.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Show initial UI.  Needed for debugging when we don't want to go back
    ''' to the beginning of the wizard into and initialize during debugging.
    ''' </summary>
    Friend Sub InitializeUI()
        Try
            ' Runs on every show, because when navigating here the step cannot tell whether it was
            ' already initialized.
            PageBuilderQueryPanel1.Initialize()

            'Disable TOP and WHERE clause if this is a DataSource
            If Me.CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
                ' This cast is only valid inside this branch, where the wizard type is
                ' QueryWizard.
                Dim queryWizardObj As QueryWizard = CType(Me.CurrentWizardDialog.CurrentWizard, QueryWizard)

                queryWizardObj.UpdateTOPAndWHEREEnabling()
                queryWizardObj.UpdateOrderByEnabling()
                queryWizardObj.UpdateOrderByEnabling()
            End If
        Catch ex As Exception
            WizardUtils.ShowError(Me, CurrentWizardDialog.Text, ex.Message)
        Finally
            CurrentWizard.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Builds up Query Definition in the WizardDialog from
    ''' data entered by the user in this step. 
    ''' </summary>
    Friend Sub UpdateQueryDef

        ' Linking runs only when multiple tables are not flagged, no named query is set and this
        ' is not the custom query wizard.
        If Not PageBuilderWizardDialog.Instance.MultipleTablesUsed AndAlso
            PageBuilderWizardDialog.Instance.QueryName = "" AndAlso
            Not PageBuilderWizardDialog.Instance.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
            Dim query As ComponentDefinitionTypes.QueryDefinition = PageBuilderWizardDialog.Instance.QueryDef

            Dim tableAlias As String
            Dim tables As ArrayList = New ArrayList
            Dim tableName As String

            If query IsNot Nothing Then
                ' Alias names are the keys and table names the values, so a table used under two
                ' aliases is added twice.
                For Each tableAlias In query.GetAllTableAliases.Keys
                    tableName = CType(query.GetAllTableAliases(tableAlias), String)
                    tables.Add(tableName)
                Next
                ' make sure that all tables on the page are linked together with a where clause.
                PageBuilderWizardDialog.Instance.EnsureAllTablesAreLinked(tables)
            End If
        End If

    End Sub

    Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
        ' Stays empty outside the query wizard, so the "DataSource" exemptions below apply only
        ' there.
        Dim objectType As String = ""
        If Me.CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
            Dim queryWizardObj As QueryWizard = CType(Me.CurrentWizard, QueryWizard)
            objectType = queryWizardObj.CurrentControlCBF.Type
        End If
        ' Must run before the check below, which throws away a query definition that still has no
        ' where clauses.
        If Me.CurrentWizardDialog.QueryDef Is Nothing AndAlso
            PageBuilderWizardDialog.Instance.MultipleTablesUsed AndAlso
            Not IsNothing(Me.PageBuilderQueryPanel1) AndAlso
            objectType <> "DataSource" Then

            ' if there are more than 1 table at this point, then the user didn't
            ' want to add any filters for their query.  In this case, we should
            ' create filters for each of the foreign keys between those joins.
            PageBuilderQueryPanel1.AddFKClauses()

        End If

        ' if the user did not use the join tables wizard, then the query def can 
        ' be nothing.  If the query def is not nothing, then we need to make sure
        ' that there is a join clause between the two tables.
        ' if there are no where clauses then we will check if there is more than 1
        ' table.  If so, then we will need to have the user select the join tables
        ' wizard.  This not only helps for fast query building, it also helps
        ' in the new query model
        If Not IsNothing(Me.CurrentWizardDialog.QueryDef) AndAlso
            Me.CurrentWizardDialog.QueryDef.whereClauses.Count = 0 Then
            ' A definition without where clauses is dropped with its aliases, so the next check
            ' treats it exactly like having none.
            Me.CurrentWizardDialog.QueryDef.tableAliases.Clear()
            Me.CurrentWizardDialog.QueryDef = Nothing
        End If
        If Not IsNothing(Me.CurrentWizard._tableStep) AndAlso
            Me.CurrentWizard._tableStep.GetSelectedTableCount > 1 Then
            If Me.CurrentWizardDialog.QueryDef Is Nothing OrElse
                Me.CurrentWizardDialog.QueryDef.whereClauses.Count = 0 Then
                If objectType <> "DataSource" Then
                    ' Jumping first makes this step visible behind the message; setting e.Cancel
                    ' then keeps the wizard here.
                    CurrentWizard.JumpToStep(Me)
                    MessageBox.Show(Me, "This panel includes multiple database tables but has no ""join criteria"" linking them, so no data is likely to be returned." & ControlChars.CrLf & "Please add a ""WHERE clause"" that relates the two tables.", _
                        "Missing ""join"" criteria", MessageBoxButtons.OK)

                    e.Cancel = True
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Builds one WhereClauseType per stored hashtable, in index order. A null definition or an
    ''' empty clause list gives an empty list. Unknown Operator, CompareDFKA or IgnoreBlankString
    ''' text throws ArgumentException.
    ''' </summary>
    Friend Shared Function MapWhereClauseFromCBF(ByVal CurrentQueryDef As ComponentDefinitionTypes.QueryDefinition) As ArrayList


        Dim whereClauseArray As ArrayList = New ArrayList

        ' get the existing where clauses

        If Not CurrentQueryDef Is Nothing AndAlso
            Not CurrentQueryDef.whereClauses Is Nothing AndAlso
            CurrentQueryDef.whereClauses.Count <> 0 Then

            Dim k As Integer
            Dim whereClauseHash As Hashtable

            Dim whereClause As WhereClauseType
            For k = 0 To CurrentQueryDef.whereClauses.Count - 1
                whereClause = New WhereClauseType
                whereClauseHash = CType(CurrentQueryDef.whereClauses.GetByIndex(k), Hashtable)
                whereClause.Field = DirectCast(whereClauseHash.Item("Field"), String)
                whereClause.CompareDFKA = GetFromCompareDFKAEnum(DirectCast(whereClauseHash.Item("CompareDFKA"), String))
                whereClause.IgnoreBlankString = GetFromIgnoreBlankStringEnum(DirectCast(whereClauseHash.Item("IgnoreBlankString"), String))
                ' Operand is created only when both its type and value are stored, otherwise it
                ' stays Nothing.
                If whereClauseHash.Item("Operand.Type") IsNot Nothing AndAlso whereClauseHash.Item("Operand.Value") IsNot Nothing Then
                    whereClause.Operand = New OperandType
                    whereClause.Operand.Type = DirectCast(whereClauseHash.Item("Operand.Type"), String)
                    whereClause.Operand.Value = DirectCast(whereClauseHash.Item("Operand.Value"), String)
                End If
                whereClause.Operator = GetFromXMLOperatorType(DirectCast(whereClauseHash.Item("Operator"), String))
                Dim positionValue As Integer = 0
                ' Position may be stored as a string or as a boxed Integer; a string such as "2"
                ' is parsed to 2, and non-numeric text throws FormatException.
                Dim positionString As String = TryCast(whereClauseHash.Item("Position"), String)
                If positionString Is Nothing Then
                    positionValue = DirectCast(whereClauseHash.Item("Position"), Integer)
                Else
                    positionValue = Integer.Parse(positionString)
                End If
                whereClause.Position = positionValue
                whereClause.TableAlias = DirectCast(whereClauseHash.Item("TableAlias"), String)

                whereClauseArray.Add(whereClause)
            Next
        End If

        Return whereClauseArray

    End Function

    ''' <summary>
    ''' Returns alias and table pairs in index order; a null or empty alias list gives an empty
    ''' list.
    ''' </summary>
    Friend Shared Function MapTableAliasFromCBF(ByVal CurrentQueryDef As ComponentDefinitionTypes.QueryDefinition) As ArrayList
        ' now lets add in the table aliases
        Dim aliases As ArrayList = New ArrayList

        If Not CurrentQueryDef.tableAliases Is Nothing AndAlso CurrentQueryDef.tableAliases.Count <> 0 Then
            Dim k As Integer
            For k = 0 To CurrentQueryDef.tableAliases.Count - 1
                Dim aliasValue As AliasType = New AliasType
                aliasValue.AliasName = DirectCast(CurrentQueryDef.tableAliases.GetKey(k), String)
                aliasValue.TableName = DirectCast(CurrentQueryDef.tableAliases.GetByIndex(k), String)
                aliases.Add(aliasValue)
            Next
        End If
        Return aliases
    End Function

    ''' <summary>
    ''' Comparison symbols pass through unchanged, while word operators become stored tokens, e.g.
    ''' "IS NOT NULL" gives "!null" and "LIKE START_WITH" gives "startsWith". Any other text throws
    ''' ArgumentException.
    ''' </summary>
    Friend Shared Function GetFromXMLOperatorType(ByVal ItemString As String) As String
        Select Case ItemString
            Case "="
                Return ItemString

            Case "<"
                Return ItemString

            Case "<="
                Return ItemString

            Case ">"
                Return ItemString

            Case "!="
                Return ItemString

            Case ">="
                Return ItemString

            Case "IS NULL"
                Return "null"

            Case "IS NOT NULL"
                Return "!null"

            Case "contains"
                Return "contains"

            Case "does not contain"
                Return "!contains"

            Case "LIKE START_WITH"
                Return "startsWith"

            Case "LIKE END_WITH"
                Return "endsWith"

            Case "LIKE"
                Return "like"

            Case "NOT LIKE"
                Return "!like"

            Case Else
                Throw New ArgumentException(("Operator " + ItemString) &
                    " is not yet supported in ConvertToXmlOperatorType")
        End Select
    End Function

    ''' <summary>
    ''' Accepts only "Default", "Yes" and "No"; a Nothing argument reaches Case Else and fails on
    ''' ToString with NullReferenceException.
    ''' </summary>
    Friend Shared Function GetFromCompareDFKAEnum(ByVal xmlOperator As String) As CompareDFKAType
        Select Case xmlOperator
            Case "Default"
                Return CompareDFKAType.Default

            Case "Yes"
                Return CompareDFKAType.Yes

            Case "No"
                Return CompareDFKAType.No

            Case Else
                Throw New ArgumentException(("Compare DFKA " + xmlOperator.ToString) & " is not yet supported in GetFromCompareDFKAEnum")


        End Select
    End Function

    ''' <summary>
    ''' Accepts only "Yes" and "No"; Nothing also reaches Case Else and fails on ToString.
    ''' </summary>
    Friend Shared Function GetFromIgnoreBlankStringEnum(ByVal xmlOperator As String) As IgnoreBlankStringType
        Select Case xmlOperator
            Case "Yes"
                Return IgnoreBlankStringType.Yes

            Case "No"
                Return IgnoreBlankStringType.No

            Case Else
                Throw New ArgumentException(("Ignore Blank String " + xmlOperator.ToString) & " is not yet supported in GetFromIgnoreBlankStringEnum")


        End Select
    End Function
End Class ' QueryStep
End Namespace
