Imports System.IO
Imports GalvaVik.Designer
Imports System.ComponentModel

Namespace DesignerUI
	Friend Class ConfigureWizardFieldStep
		Inherits FieldStep

		''' <summary>
		''' Stays empty until the step is first shown or validated.
		''' </summary>
		Private _lastRefreshedPanelStyle As String = ""

		Public Sub New()
		End Sub

		Private ReadOnly Property ConfigureWizard() As ConfigureWizard
			Get
				Return CType(CurrentWizard, ConfigureWizard)
			End Get
		End Property

		Friend Overrides Sub InitializeUI()
			MyBase.InitializeUI()
			' Customizations to the FieldStep

			'Remove Bulb 
			Me.Controls.Remove(pbxBulb)

			pnlStepDescription.Location = New Point(0, 0)
			pnlStepDescription.Size = New Size(520, 29)

			lblStepDescription.Text = "Choose the fields to display in the panel. Design Mode can fine tune uneven number of fields in columns"
			lblStepDescription.Font = New Font("Microsoft Sans Serif", 15, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
			lblStepDescription.Size = New Size(247, 25)

			'Check on first show, if the Right LB (Selected Fields) is empty, then disable Finish ...
			If lbRight.Items.Count > 0 Then
				Me.CurrentWizard.FinishEnabled = True
				Me.EnableOptionalBreadcrumbs(True)
			Else
				Me.CurrentWizard.FinishEnabled = False 'At least one field MUST be included in the panel.
				Me.EnableOptionalBreadcrumbs(False)
			End If

			'Disable Move up/down buttons if IF-THEN selected
			Dim bEnableMoveButtons As Boolean = True
			' For the gallery overlaid-text style, the list, the tree and all add, remove and
			' order buttons are locked, so neither the selection nor its order can change.
			If Me.ConfigureWizard.CurrentPanelStyle = GalvaVik.Designer.StyleNameEnum.ShowGallerywithOverlaidText.ToString() Then
				bEnableMoveButtons = False
			End If
			btnAdd.Enabled = bEnableMoveButtons
			btnRemove.Enabled = bEnableMoveButtons
			btnMoveBottom.Enabled = bEnableMoveButtons
			btnMoveDown.Enabled = bEnableMoveButtons
			btnMoveTop.Enabled = bEnableMoveButtons
			btnMoveUp.Enabled = bEnableMoveButtons

			lbRight.Enabled = bEnableMoveButtons
			tvLeft.Enabled = bEnableMoveButtons
		End Sub

		Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
			MyBase.OnShowStep(e)
			' Rebuild the UI only when the style differs from the one last rendered, so the user's
			' list state survives ordinary back and forth navigation.
			If Me.ConfigureWizard.CurrentPanelStyle <> LastRefreshedPanelStyle Then
				Me.InitializeUI()
			End If
			'Reset first to render UI correctly
			LastRefreshedPanelStyle = Me.ConfigureWizard.CurrentPanelStyle
		End Sub

		''' <summary>
		''' This holds a copy of the last panel style when the step is first displayed [ie OnShowStep()]
		''' This is used to reinitialized UI if navigating between Display and PrimaryKey style.
		''' </summary>
		Friend Property LastRefreshedPanelStyle() As String
			Get
				Return _lastRefreshedPanelStyle
			End Get
			Set(ByVal value As String)
				_lastRefreshedPanelStyle = value
			End Set
		End Property

		Public Overrides Sub OnValidateStep(ByVal e As CancelEventArgs)
			If Me.ConfigureWizard.CurrentPanelStyle <> LastRefreshedPanelStyle Then
				Me.InitializeUI()
			End If
			LastRefreshedPanelStyle = Me.ConfigureWizard.CurrentPanelStyle 'Must be at end

			Dim dialog As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance

			' Re-order the global field list based on the order they appeared on the
			' left panel control
			Me.ReorderGlobalFieldList()

			' On field selection, make sure that all primary key fields and foreign key fields
			' are included in the field to be created. If not force them. 
			FieldStep.EnsureNecessaryPKsAndFKsAreIncluded()

			' Build the panel using the derived panel schema as the file.
			Dim control As PanelControl = Me.ConfigureWizard.GetCurrentPanelPrototype()

			' With no current panel, only the reorder and the key-field check take effect and
			' nothing is rebuilt.
			If Not IsNothing(Me.ConfigureWizard.CurrentPanelControl) Then
				Dim currentPanel As PanelControl = Me.ConfigureWizard.CurrentPanelControl

				Dim pbWizardDlg As PageBuilderWizardDialog = Me.CurrentWizardDialog

				Dim panelOptionPath As String = AppInfoSettings.Current.GetPanelOptionPath(Me.ConfigureWizard.CurrentPanelStyle)

				' Automatic takes the prototype's layout, but a multi-column layout falls back to
				' one column when there are too few column definitions. For example, 5 definitions
				' with TwoColumns gives OneColumn, and 8 definitions with ThreeColumns gives
				' OneColumn.
				If currentPanel.FieldsLayout.Equals(FieldsLayoutType.Automatic) Then
					currentPanel.FieldsLayout = control.FieldsLayout
					If currentPanel.FieldsLayout.Equals(FieldsLayoutType.TwoColumns) Then
						If pbWizardDlg.ColumnDefs.Count < 6 Then
							currentPanel.FieldsLayout = FieldsLayoutType.OneColumn
						End If
					End If
					If currentPanel.FieldsLayout.Equals(FieldsLayoutType.ThreeColumns) Then
						If pbWizardDlg.ColumnDefs.Count < 9 Then
							currentPanel.FieldsLayout = FieldsLayoutType.OneColumn
						End If
					End If
				End If

				Dim numColumns As Integer = 1
				Select Case currentPanel.FieldsLayout
					Case FieldsLayoutType.Automatic
						numColumns = 1
					Case FieldsLayoutType.OneColumn
						numColumns = 1
					Case FieldsLayoutType.ThreeColumns
						numColumns = 3
					Case FieldsLayoutType.TwoColumns
						numColumns = 2
				End Select
				' This runs after the reorder and the key-field check, so the rebuilt fields
				' follow the current list order and include the required key fields.
				currentPanel.InitialiseFields(dialog.ColumnDefs, _
					Me.ConfigureWizard.PageDef, _
					control, _
					panelOptionPath, _
					dialog.SchemaManager, _
					control.DeviceSizeEnum, _
					True) 'True ensures that LB fields are ordered to match current LB order
				pbWizardDlg = Nothing
			End If
		End Sub

		Protected Overrides Function HasStyleChanged() As Boolean
			' Before the first show the stored style is empty, so a change is always reported.
			If LastRefreshedPanelStyle <> "" AndAlso LastRefreshedPanelStyle = Me.ConfigureWizard.CurrentPanelStyle Then
				Return False
			End If
			Return True
		End Function

	End Class

End Namespace
