' A designer tree node standing for a whole panel on a table, dropped into a layout as a
' GEN:PANEL, GEN:TABLE or GEN:RECORD tag. The main constructor records the table, the foreign-key
' data and the grouping, and builds the name from the table code name plus the control type of the
' chosen panel style. The one-argument constructor only sets a name and allows dropping. Clone
' rebuilds through the main constructor, then copies the name and the auto-properties that the
' constructor does not take.
#Region "Imports namespaces"

Imports GalvaVik.Designer

Imports ComponentFactory.Krypton.Toolkit
Imports DevComponents.DotNetBar

Imports BaseClasses.Utils
Imports GalvaVik.Designer.Xsl
Imports XslCompiledTransform = System.Xml.Xsl.XslCompiledTransform
Imports System.Xml.Xsl
Imports System.Xml
#End Region


#Region "PanelsTreeObject"

Namespace DesignerUI
	Class PanelsTreeObject
		Inherits DragNDropObject

		Public Sub New(ByVal panelGroupingType As ReportFormTab.PanelGroupingType, ByVal panelWhereToDropType As LayoutType, ByVal panelBeingDroppedType As String, ByVal tableName As String, ByVal tableCodeName As String, Optional ByVal fKey As Designer.SchemaManagement.ForeignKey = Nothing, Optional ByVal canDrop As Boolean = False, Optional ByVal listOfParentsOfManyToManyTable As ArrayList = Nothing)
			_fk = fKey
			_listOfFks = listOfParentsOfManyToManyTable
			_canDrop = canDrop
			_panelGroupingType = panelGroupingType
			_tableName = tableName
			_tableCodeName = tableCodeName
			_panelWhereToDropType = panelWhereToDropType
			' If GetControlType returns "" for the style, the name is only the table code name and
			' the panel type falls back to ShowTableUnRelated; otherwise, for example, Orders plus
			' a control type of TableControl gives OrdersTableControl.
			Me._name = tableCodeName & BlockEditor.ToolBoxPanelStyles.GetControlType(panelBeingDroppedType)
			If BlockEditor.ToolBoxPanelStyles.GetControlType(panelBeingDroppedType) <> "" Then
				_panelType = panelBeingDroppedType
			Else
				_panelType = "ShowTableUnRelated"
			End If

		End Sub


		''' <summary>
		''' Leaves the table, key, grouping and panel type fields at their defaults; since _canDrop
		''' is True, every path of CanDrop then returns True.
		''' </summary>
		Public Sub New(ByVal name As String)
			Me._name = name
			_canDrop = True
		End Sub

		Friend Property Name() As String
			Get
				Return Me._name
			End Get

			Set(ByVal Value As String)
				Me._name = Value
			End Set

		End Property
		Public Overrides ReadOnly Property Names() As String()
			Get
				Return New String() {_name}
			End Get
		End Property
		''' <summary>
		''' Only one case differs from the constructor flag. A many-to-many grouping accepts the
		''' inside_item_template section when the prototype panel is neither a table nor a
		''' many-to-many panel and its DeviceSizeEnum is nonzero; every other path returns _canDrop.
		''' </summary>
		Public Overrides Function CanDrop(ByVal sectionName As Designer.RowSectionType) As Boolean
			If _panelGroupingType = ReportFormTab.PanelGroupingType.ManyToMany Then
				If Not Designer.PanelTemplateManager.IsTablePanel(Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.PanelType) AndAlso Not Designer.PanelTemplateManager.IsManyToManyPanel(Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.PanelType) Then
					If Not Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.DeviceSizeEnum = 0 Then
								Select Case (sectionName)
									Case RowSectionType.inside_item_template
										Return True
								End Select
								Return _canDrop
					End If
				End If
			End If
			Return _canDrop
		End Function

		Public Overrides ReadOnly Property ObjectType() As String
			Get
				Return "Panel"
			End Get
		End Property

		Public Overrides ReadOnly Property GetGenTagPrototype() As String()
			Get

				Dim genTag As String = ""
				' A non-empty BlankPanelObjectType wins. Otherwise a panel type containing table,
				' gallery or manytomany in any letter case gives a TABLE tag and anything else a
				' RECORD tag, so ShowTableUnRelated gives <GEN:TABLE NAME="..."/>.
				If Me.BlankPanelObjectType <> "" Then
					genTag = "<GEN:PANEL NAME=""" & _name & """/>"
				Else
					If (StringUtils.InvariantLCase(Me._panelType).Contains("table") Or
						 StringUtils.InvariantLCase(Me._panelType).Contains("gallery") Or
						 StringUtils.InvariantLCase(Me._panelType).Contains("manytomany")) _
						Then
						genTag = "<GEN:TABLE NAME=""" & _name & """/>"
					Else
						genTag = "<GEN:RECORD NAME=""" & _name & """/>"
					End If
				End If
				Return New String() {genTag}
			End Get
		End Property

		Public Overrides ReadOnly Property TableName() As String
			Get
				Return Me._tableName
			End Get
		End Property
		Public ReadOnly Property TableCodeName() As String
			Get
				Return Me._tableCodeName
			End Get
		End Property

		Public Overrides ReadOnly Property TableAliasName() As String
			Get
				' Panel nodes carry no alias or field, so this and FieldName return Nothing.
				Return Nothing
			End Get
		End Property
		Public Overrides ReadOnly Property FieldName() As String
			Get
				Return Nothing
			End Get
		End Property

		Friend Property FK() As Designer.SchemaManagement.ForeignKey
			Get
				Return Me._fk
			End Get
			Set(ByVal value As Designer.SchemaManagement.ForeignKey)
				Me._fk = value
			End Set

		End Property

		Friend Property ListOfFks() As ArrayList
			Get
				Return Me._listOfFks
			End Get
			Set(ByVal value As ArrayList)
				Me._listOfFks = value
			End Set

		End Property

		Friend Property PanelGroupingType() As ReportFormTab.PanelGroupingType
			Get
				Return Me._panelGroupingType
			End Get
			Set(ByVal value As ReportFormTab.PanelGroupingType)
				Me._panelGroupingType = value
			End Set
		End Property

		Friend Property PanelType() As String
			Get
				Return Me._panelType
			End Get
			Set(ByVal value As String)
				Me._panelType = value
			End Set
		End Property
		Friend Function Clone() As PanelsTreeObject
			' The constructor recomputes the name and may rewrite the panel type, so Name is
			' copied over afterwards; IsRelated, ToolBoxStyle, DatabaseConnection and
			' BlankPanelObjectType are not constructor arguments and are copied one by one.
			Dim panelTreeObj As New PanelsTreeObject(_panelGroupingType, _panelWhereToDropType, PanelType, _tableName, _tableCodeName, Me.FK, Me._canDrop, Me._listOfFks)
			panelTreeObj.Name = Name
			panelTreeObj.IsRelated = IsRelated
			panelTreeObj.ToolBoxStyle = ToolBoxStyle
			panelTreeObj.DatabaseConnection = DatabaseConnection
            panelTreeObj.ToolBoxStyle = ToolBoxStyle
            panelTreeObj.BlankPanelObjectType = Me.BlankPanelObjectType
			Return panelTreeObj
		End Function

		Private _name As String
		Private _canDrop As Boolean
		Private _fk As Designer.SchemaManagement.ForeignKey
		Private _listOfFks As ArrayList
		Private _panelGroupingType As ReportFormTab.PanelGroupingType
		Private _tableName As String
		Private _tableCodeName As String
		Private _panelWhereToDropType As LayoutType
		Private _panelType As String
		Friend Property IsRelated() As Boolean = False
		Friend Property ToolBoxStyle() As ToolBoxStyle
		Friend Property DatabaseConnection() As BaseClasses.Configuration.DatabaseConnection
		Friend Property BlankPanelObjectType() As String = ""

		End Class

End Namespace
#End Region
