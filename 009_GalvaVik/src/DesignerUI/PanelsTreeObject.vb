' Holds two draggable designer items. The first is a data panel built from a table, an optional
' foreign key or many-to-many parent list, and a requested panel style. The second is a
' third-party control that carries a ready-made HTML fragment. The panel item builds its name from
' the table code name and the style's control type, keeps the requested style only when the
' toolbox returns a control type for it, and picks a PANEL, TABLE or RECORD tag from that style.
' For many-to-many items, its drop check looks at the main form's current panel prototype; the
' third-party item refuses record sections.
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main
Imports BaseClasses.Utils.StringUtils

Namespace DesignerUI
    Friend Class PanelsTreeObject
        Inherits DragNDropObject

#Region "Constructor"
        ''' <summary>
        ''' Constructor for table-backed panels. The foreign key and the many-to-many parent list
        ''' are stored as given and may be Nothing; canDrop defaults to False.
        ''' </summary>
        Public Sub New(ByVal panelGroupingType As ReportFormTab.PanelGroupingType _
        , ByVal panelWhereToDropType As LayoutType _
        , ByVal panelBeingDroppedType As String _
        , ByVal tableName As String _
        , ByVal tableCodeName As String _
        , Optional ByVal fKey As SchemaManagement.ForeignKey = Nothing _
        , Optional ByVal canDrop As Boolean = False _
        , Optional ByVal listOfParentsOfManyToManyTable As ArrayList = Nothing)

            _fk = fKey
            _listOfFks = listOfParentsOfManyToManyTable
            _canDrop = canDrop
            _panelGroupingType = panelGroupingType
            _tableName = tableName
            _tableCodeName = tableCodeName
            _panelWhereToDropType = panelWhereToDropType

            ' The name is the table code name followed by the toolbox control type. For example,
            ' code name Orders with a style whose control type is TableControl gives
            ' OrdersTableControl. A style with an empty control type leaves just Orders.
            Me._name = tableCodeName & BlockEditor.ToolBoxPanelStyles.GetControlType(panelBeingDroppedType)

            ' A style whose control type is empty falls back to ShowTableUnRelated. In lower case
            ' that text contains "table", so GetGenTagPrototype then gives a TABLE tag.
            If Not BlockEditor.ToolBoxPanelStyles.GetControlType(panelBeingDroppedType) = "" Then
                _panelType = panelBeingDroppedType
            Else
                _panelType = "ShowTableUnRelated"
            End If
        End Sub

        ''' <summary>
        ''' Constructor for items known only by name: it always allows drops and leaves table,
        ''' grouping, panel type and foreign keys at their defaults.
        ''' </summary>
        Public Sub New(ByVal name As String)
            _name = name
            _canDrop = True
        End Sub
#End Region

#Region "Properties"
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
                Return New String() {Me._name}
            End Get
        End Property

        Public Overrides Function CanDrop(ByVal sectionName As RowSectionType) As Boolean
            ' Only many-to-many items get an answer that depends on the drop context; every other
            ' grouping returns the constructor's flag.
            If Me.PanelGroupingType() = ReportFormTab.PanelGroupingType.ManyToMany Then

                ' The exception applies when the panel being edited is neither a table panel nor a
                ' many-to-many panel and its DeviceSizeEnum is not zero. In that case a Record
                ' section accepts the drop even when _canDrop is False.
                If Not PanelTemplateManager.IsTablePanel(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.PanelType) AndAlso Not PanelTemplateManager.IsManyToManyPanel(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.PanelType) AndAlso MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.DeviceSizeEnum <> 0 Then
                    'If you can drop on that panel, then user can drop a record/table panel into a record section of a table panel
                    Select Case sectionName
                        Case RowSectionType.Record
                            Return True
                        Case Else
                            Return _canDrop
                    End Select
                Else
                    Return Me._canDrop
                End If
            Else
                Return Me._canDrop
            End If

        End Function

        Public Overrides ReadOnly Property ObjectType() As String
            Get
                Return "Panel"
            End Get
        End Property

        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                Dim GenTagPrototype As String = ""
                ' The tag is chosen in this order. A non-empty BlankPanelObjectType gives PANEL.
                ' Otherwise a panel type containing table, gallery or manytomany, in any case,
                ' gives TABLE. Anything else gives RECORD; for example, a panel type of
                ' RecordPanel with no blank type gives a RECORD tag.
                If Not BlankPanelObjectType = "" Then
                    GenTagPrototype = "<GEN:PANEL NAME=""" & _name & """/>"
                ElseIf InvariantLCase(_panelType).Contains("table") OrElse InvariantLCase(_panelType).Contains("gallery") OrElse InvariantLCase(_panelType).Contains("manytomany") Then
                    GenTagPrototype = "<GEN:TABLE NAME=""" & _name & """/>"
                Else
                    GenTagPrototype = "<GEN:RECORD NAME=""" & _name & """/>"
                End If

                Return New String() {GenTagPrototype}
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
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property FieldName() As String
            Get
                Return Nothing
            End Get
        End Property

        Friend Property FK() As SchemaManagement.ForeignKey
            Get
                Return Me._fk
            End Get
            Set(ByVal Value As SchemaManagement.ForeignKey)
                Me._fk = Value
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
        ''' <summary>
        ''' By default, the panelgrouping type is record, but if the user selects "Table Panel" , then 
        ''' it is a table panel. Need to mark the relationship so Blank Panel can go inside a record of table.
        ''' </summary>
        ''' <remarks></remarks>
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
            ' The constructor builds the name again from PanelType. Name and the properties the
            ' constructor does not take are therefore copied afterwards, so the clone matches the
            ' source.
            Dim x As New PanelsTreeObject(Me._panelGroupingType, Me._panelWhereToDropType, PanelType _
                                            , Me._tableName _
                                            , Me._tableCodeName _
                                            , FK _
                                            , Me._canDrop _
                                            , Me._listOfFks)
            x.Name = Me.Name
            x.IsRelated = Me.IsRelated
            x.ToolBoxStyle = Me.ToolBoxStyle
            x.DatabaseConnection = Me.DatabaseConnection
            x.ToolBoxStyle = Me.ToolBoxStyle
            x.BlankPanelObjectType = Me.BlankPanelObjectType
            Return x
        End Function

        Friend Property IsRelated() As Boolean
            Get
                Return Me._isRelated
            End Get
            Set(ByVal Value As Boolean)
                Me._isRelated = Value
            End Set
        End Property

        Friend Property ToolBoxStyle() As ToolBoxStyle
            Get
                Return Me._ToolboxStyle
            End Get
            Set(ByVal Value As ToolBoxStyle)
                Me._ToolboxStyle = Value
            End Set
        End Property

        Friend Property DatabaseConnection() As BaseClasses.Configuration.DatabaseConnection
            Get
                Return Me._dbconn
            End Get
            Set(ByVal Value As BaseClasses.Configuration.DatabaseConnection)
                Me._dbconn = Value
            End Set
        End Property

        Friend Property BlankPanelObjectType() As String
            Get
                Return Me._blankPanelObjectType
            End Get
            Set(ByVal Value As String)
                Me._blankPanelObjectType = Value
            End Set
        End Property
#End Region

#Region "Private Variables"
        ''' <summary>
        ''' Stays False unless set through IsRelated; Clone carries it over.
        ''' </summary>
        Private _isRelated As Boolean = False
        ''' <summary>
        ''' Empty by default, so GetGenTagPrototype uses the TABLE and RECORD branches until a
        ''' blank-panel object type is assigned.
        ''' </summary>
        Private _blankPanelObjectType As String = ""
#End Region
    End Class

    ''' <summary>
    ''' A draggable third-party control whose generation output is the stored HTML itself rather
    ''' than a GEN tag.
    ''' </summary>
    Friend Class ThirdPartyTreeObject
        Inherits DragNDropObject

        Public Sub New(ByVal controlName As String _
                        , ByVal fileInfo As IO.FileInfo _
                        , ByVal html As String _
                        , ByVal canDrop As Boolean _
                        , ByVal codeBlock As CodeBlock _
                        , ByVal thirdPartyObjectType As String)
            Me._name = controlName
            Me._html = html
            Me._fileInfo = fileInfo
            Me._canDrop = canDrop
            Me._ThirdPartyobjectType = thirdPartyObjectType
            Me._codeBlock = codeBlock
        End Sub

        Friend Property Name() As String
            Get
                Return Me._name
            End Get
            Set(ByVal Value As String)
                Me._name = Value
            End Set
        End Property

        Friend Property HTML() As String
            Get
                Return Me._html

            End Get
            Set(ByVal Value As String)
                Me._html = Value
            End Set
        End Property

        ''' <summary>
        ''' Third-party controls are refused in a Record section; every other section uses the
        ''' constructor flag.
        ''' </summary>
        Public Overrides Function CanDrop(ByVal sectionName As RowSectionType) As Boolean
            Select Case sectionName
                Case RowSectionType.Record
                    Return False
                Case Else
                    Return Me._canDrop
            End Select
        End Function

        Public Overrides ReadOnly Property Names() As String()
            Get
                Return New String() {Me._name}
            End Get
        End Property

        Public Overloads Overrides ReadOnly Property FieldName() As String
            Get
                Return Nothing
            End Get
        End Property

        Friend ReadOnly Property FileInfo() As IO.FileInfo
            Get
                Return Me._fileInfo
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType() As String
            Get
                Return "ThirdParty"
            End Get
        End Property

        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                ' Returns the HTML unchanged, so the drop inserts exactly the markup supplied at
                ' construction or set through HTML.
                Return New String() {Me._html}
            End Get
        End Property

        Public Overrides ReadOnly Property TableName() As String
            Get
                Return Me._tableName
            End Get
        End Property

        Public Overrides ReadOnly Property TableAliasName() As String
            Get
                Return Nothing
            End Get
        End Property

        Friend Function Clone() As ThirdPartyTreeObject
            ' All six stored values go straight into the constructor, which derives nothing from
            ' them, so the copy matches without further assignments.
            Return New ThirdPartyTreeObject(Me._name, Me._fileInfo, Me._html, Me._canDrop, Me._codeBlock, Me._ThirdPartyobjectType)
        End Function

        Friend ReadOnly Property ThirdPartyObjectType() As String
            Get
                Return Me._ThirdPartyobjectType
            End Get
        End Property

        Friend Property CodeBlock() As CodeBlock
            Get
                Return Me._codeBlock
            End Get
            Set(ByVal value As CodeBlock)
                Me._codeBlock = value
            End Set
        End Property


        Private _html As String = ""
        ''' <summary>
        ''' The constructor always overwrites this default with its argument, even when that
        ''' argument is Nothing.
        ''' </summary>
        Private _ThirdPartyobjectType As String = "ThirdParty"
    End Class
End Namespace
