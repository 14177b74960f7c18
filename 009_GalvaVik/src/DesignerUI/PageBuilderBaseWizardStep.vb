Imports System
Imports System.Linq
Imports BaseClasses.Data
Imports BaseClasses.Data.BaseFilter
Imports GalvaVik.Designer.UserPreferences
Imports GalvaVik.Designer

Namespace DesignerUI
Partial Friend Class PageBuilderBaseWizardStep
    Inherits TSWizards.BaseStep

#Region "Class Variables"
    ''' <summary>
    ''' Starts False, so RaiseEntityChangeEvent stays silent until a derived step sets this flag
    ''' after the step has been shown.
    ''' </summary>
    Private _IsVisibleOnce As Boolean = False
    Private _ForceInitialize As Boolean = False
    Private _ShouldValidate As Boolean = True
    Private _IsValidated As Boolean = False
#End Region

#Region "Properties"

    ' All wizard steps are derived from this base wizrd step
    ' So we are helping to get the refernce everytime
    ' We don't want to test for null object everytime
    Friend ReadOnly Property CurrentWizardDialog As PageBuilderWizardDialog
        Get
            ' This is the shared dialog instance and may be Nothing, so callers here check it
            ' before use.
            Return PageBuilderWizardDialog.Instance
        End Get
    End Property

    ' All wizard steps are derived from this base wizrd step
    ' So we are helping to get the refernce everytime
    ' We don't want to test for null object everytime
    Friend ReadOnly Property CurrentWizard As PageBuilderBaseWizard
        Get
            ' Returns Nothing when the dialog is missing or has no child controls, rather than
            ' throwing.
            If IsNothing(CurrentWizardDialog) Then
                Return Nothing
            End If
            If IsNothing(CurrentWizardDialog.Controls) Then
                Return Nothing
            End If
            If CurrentWizardDialog.Controls.Count = 0 Then
                Return Nothing
            End If
            ' The wizard is taken to be the dialog's first child control. Inserting another
            ' control at index 0 would change what every step receives here.
            Return CurrentWizardDialog.Controls(0)
        End Get
    End Property

    ' This is to delegate the call to check if wizard is invoked
    ' from edit properties dialog
    Friend ReadOnly Property IsEditMode() As Boolean
        Get
            Return CurrentWizard.IsEditMode
        End Get
    End Property

    Protected Friend Property IsVisibleOnce() As Boolean
        Get
            Return _IsVisibleOnce
        End Get
        Set(ByVal Value As Boolean)
            _IsVisibleOnce = Value
        End Set
    End Property

    Protected Friend Property ForceInitialize() As Boolean
        Get
            Return _ForceInitialize
        End Get
        Set(ByVal Value As Boolean)
            _ForceInitialize = Value
        End Set
    End Property

    ' If _ShouldValidate flag is set to false then it will
    ' disable the validation of wizard step.
    ' Default set to true.
    Protected Friend Property ShouldValidate() As Boolean
        Get
            Return _ShouldValidate
        End Get
        Set(ByVal Value As Boolean)
            _ShouldValidate = Value
        End Set
    End Property

    Protected Friend Property IsValidated() As Boolean
        Get
            Return _IsValidated
        End Get
        Set(ByVal Value As Boolean)
            _IsValidated = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns False only when the dialog or CBF is missing, or when a compositor exists for the
    ''' current panel with a type other than DateFilter or FieldFilter. A panel with no compositor
    ''' yet counts as a filter.
    ''' </summary>
    Friend Function IsFilter() As Boolean
        If IsNothing(CurrentWizardDialog) OrElse IsNothing(CurrentWizardDialog.CBF) Then
            Return False
        End If

        If CurrentWizardDialog.CBF.IsCompositorExisting(CurrentWizardDialog.CurrentPanelName) Then
            If CurrentWizardDialog.CBF.GetCompositor(CurrentWizardDialog.CurrentPanelName, False).Type <> "DateFilter" AndAlso _
               CurrentWizardDialog.CBF.GetCompositor(CurrentWizardDialog.CurrentPanelName, False).Type <> "FieldFilter" Then
                Return False
            End If
        End If

        Return True

    End Function

    Friend Function IsSingleFieldSelection() As Boolean

        ' Filters are checked first. This means a panel without a compositor also gives True here,
        ' because IsFilter returns True in that case.
        If IsFilter() Then
            Return True
        End If

        If IsNothing(CurrentWizardDialog) OrElse IsNothing(CurrentWizardDialog.CBF) Then
            Return False
        End If

        ' Any existing compositor other than DataSource, Record or Table selects a single field.
        If CurrentWizardDialog.CBF.IsCompositorExisting(CurrentWizardDialog.CurrentPanelName) Then
            If CurrentWizardDialog.CBF.GetCompositor(CurrentWizardDialog.CurrentPanelName, False).Type <> "DataSource" AndAlso
               CurrentWizardDialog.CBF.GetCompositor(CurrentWizardDialog.CurrentPanelName, False).Type <> "Record" AndAlso
               CurrentWizardDialog.CBF.GetCompositor(CurrentWizardDialog.CurrentPanelName, False).Type <> "Table" Then
                Return True
            End If
        End If

        Return False

    End Function

    'currently it is only possible to check editability of fields on tables added through pagebuilder
    'get the table if in a single table mode
    'if in multitable mode (for all compositors) the editable option should be given only if there are
    'more than one fields. As a single tableview would remove the editable option or if the fields are
    'chosen from more than one table and one of them has single field.
    Friend Function IsEditable() As Boolean
        If IsNothing(CurrentWizardDialog) OrElse IsNothing(CurrentWizardDialog.CBF) Then
            Return False
        End If

        If Not CurrentWizardDialog.CBF.IsCompositorExisting(CurrentWizardDialog.CurrentPanelName) Then
            Return False
        End If

        ' Compositor types other than Table and Record skip the field count and always return
        ' True.
        Dim topCompositorType As String = CurrentWizardDialog.CBF.GetCompositor(CurrentWizardDialog.CurrentPanelName, False).Type
        If topCompositorType = "Table" OrElse
            topCompositorType = "Record" Then
            'virtual tables are always editable
            If Not IsNothing(CurrentWizardDialog.TableDefinition) AndAlso CurrentWizardDialog.TableDefinition.Type = Definition.TABLETYPES.VIRTUAL Then
                Return True
            End If

            Dim totalfields As Integer = 0
            Dim t_Node As TreeNode
            ' Each top-level node is a table and its child nodes are its fields, so fields are
            ' totalled across all tables. For example, tables with 1 and 0 fields give 1, which is
            ' not editable. Tables with 1 and 1 fields give 2, which is editable.
            For Each t_Node In CurrentWizard._tableStep.SelectedTableTree.Nodes
                totalfields += t_Node.Nodes.Count
            Next t_Node

            If totalfields <= 1 Then
                Return False
            End If
        End If
        Return True

    End Function

    ' Getter/setter for Message Box Error Message
    Private _messageBoxErrorMsg As String
    Friend Property MessageBoxErrorMsg() As String
        Get
            Return _messageBoxErrorMsg
        End Get

        Set(ByVal Value As String)
            _messageBoxErrorMsg = Value
        End Set
    End Property

    ' Getter/setter for Message Box Error Caption
    Private _messageBoxErrorCaption As String
    Friend Property MessageBoxErrorCaption() As String
        Get
            Return _messageBoxErrorCaption
        End Get

        Set(ByVal Value As String)
            _messageBoxErrorCaption = Value
        End Set
    End Property

#End Region

#Region "Constructor"

    ' The constructor
    Friend Sub New()
        InitializeComponent()
    End Sub

#End Region

    ' Create the entity change event args and announce the page change
    Protected Sub RaiseEntityChangeEvent(ByVal type As EntityChangeEventArgs.EntityType, ByVal action As EntityChangeEventArgs.EntityAction, ByVal name As String, Optional ByVal defer As Boolean = False)
        ' We can come here during initialization when we are adding existing tables to our datasource
        ' This may result in disabling the databindings for Page Load command
        If IsVisibleOnce Then
            Dim changeEvent As New EntityChangeEventArgs(type, action, name, defer)
            ' When there is no main form, the event is dropped without error.
            Dim currentMainForm As Main.MainForm = Main.MainForm.Instance
            If Not currentMainForm Is Nothing Then
                currentMainForm.MainEntityChangeHandler.RaiseEntityChangeEvent(Me, changeEvent)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the linked table definition only when a linked connection exists for the same server
    ''' and database name. Otherwise the schema is read straight from the given connection.
    ''' </summary>
    Friend Shared Function GetLinkedOrUnlinkedTableDef(ByVal tableName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection) As GalvaVik.Designer.SchemaManagement.XmlTableDefinition

        ' First check whether the table is already linked or not
        ' Get the list of all linked tables
        Dim connectionList As New DatabaseConnectionList()

        ' see if we have a linked connection for this database server and database name
        Dim linkedConnectionInfo As BaseClasses.Configuration.DatabaseConnection
        linkedConnectionInfo = connectionList.Item(connection.DatabaseServer, connection.DatabaseName)

        If linkedConnectionInfo Is Nothing Then
            Return SchemaManagement.SchemaManager.GetTableSchema(tableName, connection.ConnectionName, connection, False)
        End If

        Return SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)

    End Function

    ' Gets the simple table name from a compund table name
    Friend Shared Function GetSimpleTableNameFromCompoundTableName(ByVal compoundTablename As String) As String

        Try
            Dim dbName As String = Nothing
            Dim simpleTablename As String = Nothing

            ' A name without the separator yields one token, so ParseTableIdentifier throws and
            ' the catch returns the input unchanged. For example, "Orders" returns "Orders".
            ParseTableIdentifier(compoundTablename, dbName, simpleTablename)
            GetSimpleTableNameFromCompoundTableName = simpleTablename
        Catch ex As Exception
            'The string was not a compound tablename.
            GetSimpleTableNameFromCompoundTableName = compoundTablename
        End Try
    End Function

    ' Gets the field name from table name composed and field name
    Friend Shared Function GetFieldNameFromTableAndFieldName(ByVal tableAndFieldName As String) As String

        Try
            Dim simpleTablename As String = Nothing
            Dim fieldName As String = Nothing

            ' This reuses the two-part table parser. Only the first two tokens are read and any
            ' further tokens are ignored.
            ParseTableIdentifier(tableAndFieldName, simpleTablename, fieldName)
            GetFieldNameFromTableAndFieldName = fieldName
        Catch ex As Exception
            'The string was not a compound field identifier.
            GetFieldNameFromTableAndFieldName = tableAndFieldName
        End Try
    End Function

    ' Gets the table name from table name and field name composed
    Friend Shared Function GetTableNameFromTableAndFieldName(ByVal tableAndFieldName As String) As String

        Try
            Dim simpleTablename As String = Nothing
            Dim fieldName As String = Nothing
            ParseTableIdentifier(tableAndFieldName, simpleTablename, fieldName)
            GetTableNameFromTableAndFieldName = simpleTablename
        Catch ex As Exception
            'The string was not a compound field identifier.
            GetTableNameFromTableAndFieldName = tableAndFieldName
        End Try
    End Function

    ' Gets the calculation string from calculation enum value
    Public Overloads Shared Function CalculationToString(ByVal calculation As Cdf.Generated.SQLOperationType) As String

        ' These texts must match CalculationFromString exactly. Changing one side without the
        ' other makes parsed identifiers fall back to NONE.
        Select Case calculation
            Case Cdf.Generated.SQLOperationType.AVERAGE
                Return "Average of"
            Case Cdf.Generated.SQLOperationType.CountOf
                Return "Count of Records"
            Case Cdf.Generated.SQLOperationType.Maximum
                Return "Maximum of"
            Case Cdf.Generated.SQLOperationType.Minimum
                Return "Minimum of"
            Case Cdf.Generated.SQLOperationType.NONE
                Return ""
            Case Cdf.Generated.SQLOperationType.SUM
                Return "Sum of"
            Case Else
                Return ""
        End Select
    End Function

    ' Gets the calculation value from string
    Public Overloads Shared Function CalculationFromString(ByVal calculationString As String) As Cdf.Generated.SQLOperationType

        ' Empty or unrecognised text maps to NONE, the same value NONE is written as.
        If calculationString = "Average of" Then
            Return Cdf.Generated.SQLOperationType.AVERAGE
        ElseIf calculationString = "Count of Records" Then
            Return Cdf.Generated.SQLOperationType.CountOf
        ElseIf calculationString = "Maximum of" Then
            Return Cdf.Generated.SQLOperationType.Maximum
        ElseIf calculationString = "Minimum of" Then
            Return Cdf.Generated.SQLOperationType.Minimum
        ElseIf calculationString = "Sum of" Then
            Return Cdf.Generated.SQLOperationType.SUM
        Else
            Return Cdf.Generated.SQLOperationType.NONE
        End If
    End Function

    ''' <summary>
    ''' A name or alias containing this sequence would split into extra tokens and shift every later
    ''' field. Changing the value stops identifiers built with the old one from parsing.
    ''' </summary>
    Private Const ITEM_PATH_SEPERATOR As String = "<LANRODEX%_FIELD'_SEP*>"

    ' Use this method to create a field list item that carries the information about its database, table
    ' field and calculation associated with this.
    ' FieldIdentification string is a string with following format:
    ' [DatabaseName]<LANRODEX%_FIELD'_SEP*>[TableName]<LANRODEX%_FIELD'_SEP*>[TableAlias]<LANRODEX%_FIELD'_SEP*>[FieldName]<LANRODEX%_FIELD'_SEP*>[FieldAlias]<LANRODEX%_FIELD'_SEP*>[Calculation]
    Friend Overloads Shared Function CreateFieldIdentifier(ByVal dbName As String, ByVal tableName As String, ByVal tableAlias As String, ByVal fieldName As String, ByVal fieldAlias As String, ByVal calculation As Cdf.Generated.SQLOperationType) As String

        ' Slot order must match the token indexes read in ParseFieldIdentifier.
        Dim input(5) As String

        input(0) = dbName
        input(1) = tableName
        input(2) = tableAlias
        input(3) = fieldName
        input(4) = fieldAlias
        ' The calculation is stored as its display text, so parsing depends on
        ' CalculationFromString.
        input(5) = CalculationToString(calculation)

        Return System.String.Join(ITEM_PATH_SEPERATOR, input)
    End Function

    ' Use this method to create a field list item that carries the information about its database, table
    ' field and calculation associated with this.
    Friend Overloads Shared Function CreateFieldIdentifier(ByVal dbTable As DatabaseTable, ByVal fieldName As String) As String
        Dim tableName As String = dbTable.TableName
        Dim tableAlias As String = dbTable.TableAlias

        ' An alias equal to the table name is dropped, so the identifier carries an alias only
        ' when it differs.
        If tableName = tableAlias Then
            tableAlias = ""
        End If

        ' The display name of the database server is stored, not the connection name.
        Return CreateFieldIdentifier(dbTable.DatabaseServerDisplayName, tableName, tableAlias, fieldName, dbTable.FieldAlias, dbTable.Calculation)
    End Function

    ' Use this method to parse the field list item that carries the information about its database, table
    ' field and calculation associated with this.
    ' FieldIdentification string is a string with following format:
    ' [DatabaseName]<LANRODEX%_FIELD'_SEP*>[TableName]<LANRODEX%_FIELD'_SEP*>[TableAlias]<LANRODEX%_FIELD'_SEP*>[FieldName]<LANRODEX%_FIELD'_SEP*>[FieldAlias]<LANRODEX%_FIELD'_SEP*>[Calculation]
    Friend Shared Overloads Sub ParseFieldIdentifier(ByVal itemPath As String, ByRef dbName As String, ByRef tableName As String, ByRef tableAlias As String, ByRef fieldName As String, ByRef fieldAlias As String, ByRef calculation As Cdf.Generated.SQLOperationType)

        Dim calculationString As String = ""

        Dim itemPathTokens As String() = Split(itemPath, ITEM_PATH_SEPERATOR)

        ' With fewer than six tokens, the ByRef outputs keep their incoming values and only
        ' calculation is reset, to NONE. Tokens beyond the sixth are ignored.
        If itemPathTokens.Count() >= 6 Then
            dbName = itemPathTokens(0)
            tableName = itemPathTokens(1)
            tableAlias = itemPathTokens(2)
            fieldName = itemPathTokens(3)
            fieldAlias = itemPathTokens(4)
            calculationString = itemPathTokens(5)
        End If

        calculation = CalculationFromString(calculationString)

    End Sub

    ' Use this method to create a table list item that carries the information about its database and table
    Friend Overloads Shared Function CreateTableIdentifier(ByVal dbName As String, ByVal tableName As String) As String

        ' Two slots; ParseTableIdentifier reads tokens 0 and 1 in this order.
        Dim input(1) As String
        input(0) = dbName
        input(1) = tableName

        Return System.String.Join(ITEM_PATH_SEPERATOR, input)

    End Function

    ' Use this method to create a table list item that carries the information about its database and table
    Friend Overloads Shared Function CreateTableIdentifier(ByVal dbTable As DatabaseTable) As String

        Dim tableName As String = dbTable.TableName
        ' Unlike the field identifier, a non-empty alias replaces the table name here.
        If Not (dbTable.TableAlias Is Nothing) AndAlso dbTable.TableAlias <> "" Then
            tableName = dbTable.TableAlias
        End If

        Return CreateTableIdentifier(dbTable.DatabaseServerDisplayName, tableName)

    End Function

    ' Use this method to parse the table list item that carries the information about its database and table
    Friend Overloads Shared Sub ParseTableIdentifier(ByVal itemPath As String, ByRef dbName As String, ByRef tableName As String)
        ' A string without the separator gives one token, so reading index 1 throws
        ' IndexOutOfRangeException. The Get helpers above depend on that exception to return their
        ' input.
        Dim itemPathTokens As String() = Split(itemPath, ITEM_PATH_SEPERATOR)
        dbName = itemPathTokens(0)
        tableName = itemPathTokens(1)
    End Sub

    ' Enable/Disable the optional breadcrumbs
    Friend Overridable Sub EnableOptionalBreadcrumbs(ByVal enableFlag As Boolean)
        CurrentWizard.EnableTableConfigurationSteps()
    End Sub
End Class
End Namespace
