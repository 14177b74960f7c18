' Declares per-dialog private fields for a table, schema, column and schema manager. It also
' declares Shared public copies of the same kinds of objects, plus remembered previous settings,
' foreign key lists and a panel.
#Region "Imports directives"
Imports GalvaVik.Designer.TabledDataObject
Imports GalvaVik.Designers
Imports GalvaVik.DesignerUI.TableProperties
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI
Imports GalvaVik.Designers.CodeProperties

Imports BaseClasses.Resources
#End Region

Namespace DesignerUI.V

    Partial Class FieldPropertiesDialog
        Inherits System.Windows.Forms.Form

#Region "Private variables"
		Private _tableInfo As W.TableInfo
        Private _schema As W.SchemaInfo
		Private _column As W.ColumnDefinition
		''' <summary>
		''' Although it sits among instance fields, _keysInfo is Shared, so every dialog reads and
		''' writes the same list.
		''' </summary>
		Friend Shared _keysInfo As System.Collections.ArrayList 
        Private _scmgr As W.SchemaManager

		Public Shared _previousValidationType As String
		Public Shared _previousRequiredSet As Boolean
		Public Shared _previousDBSquenece As String
		Public Shared _previousVPKSet As Boolean
		Public Shared _previousTrimSpacesSet As Boolean

		''' <summary>
		''' Multiplying by 1D leaves a width unchanged, e.g. 120 * 1D is 120.
		''' </summary>
		Friend Const WIDTH_MULTIPLIER As Decimal = 1D

        Private Const DefaultMaxLength As Integer = 0
		Public Shared _ignoreNotifications As Boolean
#End Region

#Region "Public variables"
		Public Shared myFieldProperties As FieldProperties
        Public Shared mySchema As W.SchemaInfo
		Public Shared myColumn As W.ColumnDefinition
        Public Shared myTableInfo As W.TableInfo
        Public Shared myKeysInfo As System.Collections.ArrayList
		Public Shared myScmgr As W.SchemaManager
		Public Shared owner As System.Windows.Forms.Form
#End Region

		Friend Shared PreviousKeysInfo As System.Collections.ArrayList
		Friend Shared previousVFKs As System.Collections.ArrayList
		Friend Shared myFK As ForeignKeyEditor.ForeignKey
		Friend Shared DFKA As String

#Region "Panel VirtualKeys"
		''' <summary>
		''' Shared and WithEvents, so one panel serves all dialogs, and assigning another Panel
		''' moves Handles-based handlers to it.
		''' </summary>
		Friend Shared WithEvents pnlVirtualForeignKeys As System.Windows.Forms.Panel
#End Region

    End Class

End Namespace
