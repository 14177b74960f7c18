' Defines the toolbox entries the designer can drag onto a layout: table-bound panels, third-party
' controls, field values, field labels, and sums or counts. Each class derives from
' DragNDropObject and reports its names, an object type string, whether it may be dropped into a
' given row section, and the GEN tag text it produces. Field values and sums/counts decide
' droppability from their panel type, reading the current data layout of the main form's design
' page. Each Clone rebuilds the entry through a constructor and then copies back state that
' constructor would derive differently, chiefly the name.
Imports System.Windows.Forms
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement

Namespace DesignerUI

    ''' <summary>
    ''' Part of the toolbox
    ''' </summary>
    Friend Class PanelsTreeObject

        Inherits DragNDropObject

        ''' <summary>
        ''' Only the IsRelated property reads or writes this, and Clone carries it over.
        ''' </summary>
        Private _isRelated As Boolean = False
        ''' <summary>
        ''' When this is non-empty, GetGenTagPrototype emits a GEN:PANEL tag whatever the panel type
        ''' is.
        ''' </summary>
        Private _blankPanelObjectType As String = ""

        ''' <param name="panelWhereToDropType">indicates where the preews control panel should appear, for drag and drop</param>
        ''' <param name="panelBeingDroppedType">indicates what is really being dropped</param>
        Public Sub New(ByVal panelGroupingType As ReportFormTab.PanelGroupingType, ByVal panelWhereToDropType As GalvaVik.Designer.LayoutType, ByVal panelBeingDroppedType As String, ByVal tableName As String, ByVal tableCodeName As String, Optional ByVal fKey As ForeignKey = Nothing, Optional ByVal canDrop As Boolean = False)
            ' The name is the table code name followed by the control type that ToolBoxPanelStyles
            ' reports for the dropped panel type. When that control type is empty, the name is
            ' just the code name and the panel type falls back to "ShowTableUnRelated", which the
            ' tag prototype treats as a table.
            _fk = fKey
            _canDrop = canDrop
            _panelGroupingType = panelGroupingType
            _tableName = tableName
            _tableCodeName = tableCodeName
            _panelWhereToDropType = panelWhereToDropType
            _name = tableCodeName + BlockEditor.ToolBoxPanelStyles.GetControlType(panelBeingDroppedType)
            If BlockEditor.ToolBoxPanelStyles.GetControlType(panelBeingDroppedType) <> "" Then
                _panelType = panelBeingDroppedType
            Else
                _panelType = "ShowTableUnRelated"
            End If

        End Sub

        Public Sub New(ByVal name As String)
            ' Builds a named, droppable entry whose grouping, table, foreign key and panel type
            ' are left unset.
            Me._name = name
            _canDrop = True
        End Sub

        Friend Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public Overrides ReadOnly Property Names() As String()
            Get
                Return New String() {_name}
            End Get
        End Property

        Public Overrides Function CanDrop(ByVal sectionName As GalvaVik.Designer.RowSectionType) As Boolean
            ' Panels ignore the row section, so the answer is the flag given at construction.
            Return _canDrop
        End Function

        Public ReadOnly Overrides Property ObjectType() As String
            Get
                Return "Panel"
            End Get
        End Property

        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                ' A non-empty BlankPanelObjectType gives GEN:PANEL. Otherwise the lower-cased
                ' panel type is searched: "gallery" or "table" gives GEN:TABLE and anything else
                ' GEN:RECORD. For example, "ShowTableUnRelated" becomes "showtableunrelated",
                ' which contains "table", so the result is a GEN:TABLE tag.
                Dim textstr As String = ""
                If BlankPanelObjectType <> "" Then
                    textstr = "<GEN:PANEL NAME=""" + _name + """/>"
                Else
                    If BaseClasses.Utils.StringUtils.InvariantLCase(_panelType).Contains("gallery") Then
                        textstr = "<GEN:TABLE NAME=""" + _name + """/>"
                    ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(_panelType).Contains("table") Then
                        textstr = "<GEN:TABLE NAME=""" + _name + """/>"
                    Else
                        textstr = "<GEN:RECORD NAME=""" + _name + """/>"

                    End If
                End If
                Return New String() {textstr}
            End Get
        End Property

#Region "Public Interface"

        Public Overrides ReadOnly Property TableName() As String
            Get
                Return _tableName
            End Get
        End Property

        Public ReadOnly Property TableCodeName() As String
            Get
                Return _tableCodeName
            End Get
        End Property

        Public Overrides ReadOnly Property TableAliasName() As String
            Get
                ' A panel covers a whole table, so it reports no alias here and no single field
                ' below.
                Return Nothing
            End Get
        End Property
        Public Overrides ReadOnly Property FieldName() As String
            Get
                Return Nothing
            End Get
        End Property

#End Region

#Region "Internal Interface"
        Friend Property FK() As ForeignKey
            Get
                Return _fk
            End Get
            Set(ByVal value As ForeignKey)
                _fk = value
            End Set
        End Property

        Friend Property PanelGroupingType() As ReportFormTab.PanelGroupingType
            Get
                Return _panelGroupingType
            End Get
            Set(ByVal value As ReportFormTab.PanelGroupingType)
                _panelGroupingType = value
            End Set
        End Property

        Friend Property PanelType() As String
            Get
                Return _panelType
            End Get
            Set(ByVal value As String)
                _panelType = value
            End Set
        End Property

        Friend Function Clone() As PanelsTreeObject
            ' The constructor recomputes the name from PanelType, so Name is copied afterwards to
            ' keep a renamed entry's name. The other properties are not constructor parameters and
            ' are copied one by one.
            Dim r As New PanelsTreeObject(_panelGroupingType, _panelWhereToDropType, PanelType, _tableName, _tableCodeName, FK, _canDrop)
            r.Name = Name
            r.IsRelated = IsRelated
            r.ToolBoxStyle = ToolBoxStyle
            r.DatabaseConnection = DatabaseConnection
            r.ToolBoxStyle = ToolBoxStyle
            r.BlankPanelObjectType = BlankPanelObjectType

            Return r

        End Function

        Friend Property IsRelated() As Boolean
            Get
                Return _isRelated
            End Get
            Set(ByVal value As Boolean)
                _isRelated = value
            End Set
        End Property

        Friend Property ToolBoxStyle() As GalvaVik.Designer.ToolBoxStyle
            Get
                Return _ToolboxStyle
            End Get
            Set(ByVal value As GalvaVik.Designer.ToolBoxStyle)
                _ToolboxStyle = value
            End Set
        End Property

        Friend Property DatabaseConnection() As BaseClasses.Configuration.DatabaseConnection
            Get
                Return _dbconn
            End Get
            Set(ByVal value As BaseClasses.Configuration.DatabaseConnection)
                _dbconn = value
            End Set
        End Property

        Friend Property BlankPanelObjectType() As String
            Get
                Return _blankPanelObjectType
            End Get
            Set(ByVal value As String)
                _blankPanelObjectType = value
            End Set
        End Property
#End Region

    End Class

    Friend Class ThirdPartyTreeObject

        Inherits DragNDropObject

        ''' <summary>
        ''' Markup that GetGenTagPrototype returns verbatim.
        ''' </summary>
        Private _html As String = ""
        ''' <summary>
        ''' This is separate from ObjectType, which returns "ThirdParty" regardless; the field is
        ''' read through ThirdPartyObjectType and passed on by Clone.
        ''' </summary>
        Private _ThirdPartyobjectType As String = "ThirdParty"

        Public Sub New(ByVal controlName As String, ByVal fileInfo As System.IO.FileInfo, ByVal html As String, ByVal canDrop As Boolean, ByVal codeBlock As GalvaVik.Designer.CodeBlock, ByVal thirdPartyObjectType As String)
            _name = controlName
            _html = html
            _fileInfo = fileInfo
            _canDrop = canDrop
            _ThirdPartyobjectType = thirdPartyObjectType
            _codeBlock = codeBlock
        End Sub

        Friend Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Friend Property HTML() As String
            Get
                Return _html
            End Get
            Set(ByVal value As String)
                _html = value
            End Set
        End Property

        Public Overrides Function CanDrop(ByVal sectionName As GalvaVik.Designer.RowSectionType) As Boolean
            ' Third-party controls may go anywhere except the Headers section, which refuses them
            ' even when _canDrop is True.
            Select Case sectionName
                Case GalvaVik.Designer.RowSectionType.Headers
                    Return False
                Case Else
                    Return _canDrop
            End Select
        End Function

        Public Overrides ReadOnly Property Names() As String()
            Get
                Return New String() {_name}
            End Get
        End Property

        Public Overrides ReadOnly Property FieldName() As String
            Get
                Return Nothing
            End Get
        End Property

        Friend ReadOnly Property FileInfo() As System.IO.FileInfo
            Get
                Return _fileInfo
            End Get
        End Property

        Public ReadOnly Overrides Property ObjectType() As String
            Get
                Return "ThirdParty"
            End Get
        End Property

        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                ' No GEN tag is built here; the stored HTML is itself the prototype.
                Return New String() {_html}
            End Get
        End Property

        Public Overrides ReadOnly Property TableName() As String
            Get
                Return _tableName
            End Get
        End Property

        Public Overrides ReadOnly Property TableAliasName() As String
            Get
                Return Nothing
            End Get
        End Property


        Friend Function Clone() As ThirdPartyTreeObject
            ' Rebuilt from the current field values, so the name, HTML, type and drop flag carry
            ' over as they are now, and the clone refers to the same FileInfo object.
            Dim r As New ThirdPartyTreeObject(_name, _fileInfo, _html, _canDrop, _codeBlock, _ThirdPartyobjectType)
            Return r
        End Function

        Friend ReadOnly Property ThirdPartyObjectType() As String
            Get
                Return _ThirdPartyobjectType
            End Get
        End Property

        Friend Property CodeBlock() As GalvaVik.Designer.CodeBlock
            Get
                Return _codeBlock
            End Get
            Set(ByVal value As GalvaVik.Designer.CodeBlock)
                _codeBlock = value
            End Set
        End Property

    End Class

    Friend Class FieldValueTreeObject
        Inherits DragNDropObject

        Public Sub New(ByVal name As String, ByVal fieldName As String, ByVal canDrop As Boolean, ByVal panelType As String)
            ' _fieldName is set first because the FieldName property returns it, and the name is
            ' derived from it when no name is given.
            Me._fieldName = fieldName
            If name Is Nothing OrElse name.Trim() = "" Then
                Me._name = PanelBuilder.GetFieldValueName(Me.FieldName)
            Else
                Me._name = PanelBuilder.GetFieldValueName(name)
            End If
            Dim i As Integer = 1
            Dim newName As String = fieldName
            ' A derived name that is a reserved word is replaced by the raw field name plus a
            ' counter, trying 1, 2 and so on until ReservedWords accepts it. For example, field
            ' "Total" gives "Total1", or "Total2" if "Total1" is reserved too.
            While ReservedWords.Instance.IsReserved(_name)
                _name = newName + i.ToString
                i = i + 1
            End While

            Me._canDrop = canDrop
            Me._panelType = panelType
        End Sub


        Friend Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public Overrides ReadOnly Property Names() As String()
            Get
                Return New String() {_name}
            End Get
        End Property

        Public Overrides Function CanDrop(ByVal sectionName As GalvaVik.Designer.RowSectionType) As Boolean
            ' Assumes the main form has a current design-and-preview page with a current data
            ' layout. Blank layouts use the page-independent check, and other layouts ask the page
            ' about the given section; the result matters only for table panels below.
            Dim form As Main.MainForm = Main.MainForm.Instance
            Dim page As DesignAndPreviewPage = form.CurrentDesignAndPreviewPage
            Dim currentDatalayout As DataLayout = page.blockEditor.CurrentDataLayout
            Dim isCurrentDataLayoutRecordOrTable As Boolean
            If currentDatalayout.Type = LayoutType.Blank Then
                isCurrentDataLayoutRecordOrTable = DesignAndPreviewPage.GetInsideItemTemplateForBlankPanel()
            Else
                isCurrentDataLayoutRecordOrTable = page.GetInsideitemTemplateOfCurrentLayout(sectionName)
            End If

            ' Record panels accept a field value whenever _canDrop allows it. Table panels also
            ' need the layout check above to be True, and any other panel type refuses.
            If GalvaVik.Designer.PanelTemplateManager.IsRecordPanel(_panelType) Then

                Return _canDrop
            ElseIf GalvaVik.Designer.PanelTemplateManager.IsTablePanel(_panelType) Then
                Return isCurrentDataLayoutRecordOrTable AndAlso _canDrop
            End If
            Return False
        End Function

        Public ReadOnly Overrides Property ObjectType() As String
            Get
                Return "FieldValue"
            End Get
        End Property

        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                Dim fieldValueText As String = "<GEN:FIELDVALUE NAME=""" + _name + """ />"
                Return New String() {fieldValueText}
            End Get
        End Property

        Public Overrides ReadOnly Property FieldName() As String
            Get
                Return _fieldName
            End Get
        End Property

#Region "Public Interface"

        ''' <summary>
        ''' Must be assigned before TableName or TableAliasName is read, since both read through it.
        ''' </summary>
        Friend Property DatabaseTable() As GalvaVik.Designer.DatabaseTable
            Get
                Return _databaseTable
            End Get
            Set(ByVal value As GalvaVik.Designer.DatabaseTable)
                _databaseTable = value
            End Set
        End Property

        Friend Property PanelType() As String
            Get
                Return _panelType
            End Get
            Set(ByVal value As String)
                _panelType = value
            End Set
        End Property

        Public Overrides ReadOnly Property TableName() As String
            Get
                Return _databaseTable.TableName
            End Get
        End Property

        Public Overrides ReadOnly Property TableAliasName() As String
            Get
                Return _databaseTable.TableAlias
            End Get
        End Property

#End Region

        Friend Function Clone() As FieldValueTreeObject
            ' Passing Name through the constructor runs it through GetFieldValueName again, so
            ' _name is overwritten afterwards with the exact current name. The clone gets the same
            ' DatabaseTable.
            Dim r As New FieldValueTreeObject(Name, FieldName, _canDrop, _panelType)
            r._databaseTable = _databaseTable
            r._name = _name
            Return r
        End Function
    End Class

    Friend Class FieldLabelTreeObject
        Inherits DragNDropObject
        Public Sub New(ByVal name As String, ByVal fieldName As String, ByVal canDrop As Boolean)
            ' Follows the same naming rules as FieldValueTreeObject but through GetFieldLabelName.
            ' With a blank name and a blank field name, the label name is derived from the literal
            ' "FieldName" that the FieldName property returns.
            Me._fieldName = fieldName
            If name Is Nothing OrElse name.Trim() = "" Then
                Me._name = PanelBuilder.GetFieldLabelName(Me.FieldName)
            Else
                Me._name = PanelBuilder.GetFieldLabelName(name)
            End If
            Dim i As Integer = 1
            Dim newName As String = fieldName
            While ReservedWords.Instance.IsReserved(_name)
                _name = newName + i.ToString
                i = i + 1
            End While

            Me._canDrop = canDrop

        End Sub


        Friend Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public Overrides ReadOnly Property Names() As String()
            Get
                Return New String() {_name}
            End Get
        End Property

        Public Overrides Function CanDrop(ByVal sectionName As GalvaVik.Designer.RowSectionType) As Boolean
            Return _canDrop
        End Function

        Public ReadOnly Overrides Property ObjectType() As String
            Get
                Return "FieldLabel"
            End Get
        End Property

        Public Overrides ReadOnly Property FieldName() As String
            Get
                ' A blank field name reads as the literal "FieldName", and both the constructor
                ' and Clone see that literal.
                If _fieldName Is Nothing OrElse _fieldName.Trim() = "" Then
                    Return "FieldName"
                End If
                Return _fieldName
            End Get
        End Property

#Region "Public Interface"

        Friend Property DatabaseTable() As GalvaVik.Designer.DatabaseTable
            Get
                Return _databaseTable
            End Get
            Set(ByVal value As GalvaVik.Designer.DatabaseTable)
                _databaseTable = value
            End Set
        End Property


        Public Overrides ReadOnly Property TableName() As String
            Get
                Return _databaseTable.TableName
            End Get
        End Property

        Public Overrides ReadOnly Property TableAliasName() As String
            Get
                Return _databaseTable.TableAlias
            End Get
        End Property

        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                Dim textstr As String = "<GEN:FIELDLABEL NAME=""" + _name + """ />"
                Return New String() {textstr}
            End Get
        End Property
#End Region

        Friend Function Clone() As FieldLabelTreeObject
            ' Because FieldName turns a blank field name into "FieldName", a clone of such an
            ' entry stores that literal as its field name; its name is then restored from _name.
            Dim r As New FieldLabelTreeObject(Name, FieldName, _canDrop)
            r._databaseTable = _databaseTable
            r._name = _name
            Return r
        End Function
    End Class

    Friend Class SumsAndCountsTreeObject
        Inherits DragNDropObject

        ''' <summary>
        ''' Both constructors set this: the first stores the given payload, and the second builds a
        ''' new one from the join list, field, action and table.
        ''' </summary>
        Private _pPayload As BlockEditor.SumsAndCountsPayload = Nothing

        Public Sub New(ByVal pl As BlockEditor.SumsAndCountsPayload, ByVal panelType As String, Optional ByVal canDrop As Boolean = False)
            ' The name joins the target table's code name, the target field and the action's
            ' string form with no separators.
            _pPayload = pl
            _canDrop = canDrop
            _tableName = pl.TargetTable.TableName
            _tablesCodeName = pl.TargetTable.TableCodeName
            _targetField = pl.TargetField
            _panelType = panelType
            _name = _tablesCodeName + _targetField + BlockEditor.SumsAndCountsPayload.GetActionString(pl.Action)
        End Sub

        ''' <summary>
        ''' Builds the payload here and takes the name from CommonUtils.GetControlName rather than
        ''' the concatenation used by the other constructor.
        ''' </summary>
        Public Sub New(ByVal joinList As List(Of BlockEditor.Join), ByVal field As String, ByVal action As BlockEditor.SumsAndCountsPayload.Actions, ByVal table As GalvaVik.Designer.SchemaManagement.XmlTableDefinition, ByVal panelType As String, Optional ByVal canDrop As Boolean = False)
            _canDrop = canDrop
            _tableName = table.TableName
            _tablesCodeName = table.TableCodeName
            _targetField = field
            _pPayload = New BlockEditor.SumsAndCountsPayload
            _pPayload.Action = action
            _pPayload.AddJoinList(joinList)
            _pPayload.TargetField = field
            _pPayload.TargetTable = table
            _panelType = panelType
            _name = GalvaVik.Designer.CommonUtils.GetControlName(_pPayload)
        End Sub

        Friend Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public Overrides ReadOnly Property Names() As String()
            Get
                Return New String() {_name}
            End Get
        End Property

        Public Overrides Function CanDrop(ByVal sectionName As GalvaVik.Designer.RowSectionType) As Boolean
            Dim form As Main.MainForm = Main.MainForm.Instance
            Dim page As DesignAndPreviewPage = form.CurrentDesignAndPreviewPage
            Dim currentDatalayout As DataLayout = page.blockEditor.CurrentDataLayout
            Dim isCurrentDataLayoutRecordOrTable As Boolean
            If currentDatalayout.Type = LayoutType.Blank Then
                isCurrentDataLayoutRecordOrTable = DesignAndPreviewPage.GetInsideItemTemplateForBlankPanel()
            Else
                isCurrentDataLayoutRecordOrTable = page.GetInsideitemTemplateOfCurrentLayout(sectionName)
            End If

            ' Record and table panels both return _canDrop, and any other panel type refuses the
            ' drop.
            If GalvaVik.Designer.PanelTemplateManager.IsRecordPanel(_panelType) Then
                Return _canDrop
            ElseIf GalvaVik.Designer.PanelTemplateManager.IsTablePanel(_panelType) Then
                Return _canDrop
            End If
            Return False
        End Function

        Public ReadOnly Overrides Property ObjectType() As String
            Get
                Return "Reporting"
            End Get
        End Property

        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                ' Sums and counts are emitted as GEN:LITERAL tags named after the entry.
                Dim textstring As String = "<GEN:LITERAL NAME=""" & _name & """/>"
                Return New String() {textstring}
            End Get
        End Property

#Region "Public Interface"

        Public Overrides ReadOnly Property TableName() As String
            Get
                Return _tableName
            End Get
        End Property

        Public Overrides ReadOnly Property TableAliasName() As String
            Get
                Return Nothing
            End Get
        End Property

        Public Property Payload() As BlockEditor.SumsAndCountsPayload
            Get
                Return _pPayload
            End Get
            Set(ByVal value As BlockEditor.SumsAndCountsPayload)
                _pPayload = value
            End Set
        End Property

        Public Overrides ReadOnly Property FieldName() As String
            Get
                Return _targetField
            End Get
        End Property

#End Region

#Region "Internal Interface"

        ''' <summary>
        ''' Neither constructor sets this, so it stays Nothing until assigned.
        ''' </summary>
        Friend Property FK() As ForeignKey
            Get
                Return _fk
            End Get
            Set(ByVal value As ForeignKey)
                _fk = value
            End Set
        End Property

        Friend ReadOnly Property PanelType() As String
            Get
                Return _panelType
            End Get
        End Property

        Friend Function Clone() As SumsAndCountsTreeObject
            ' Clone always goes through the payload constructor, which renames the entry by
            ' concatenation, so Name is copied back. This matters for entries built by the
            ' join-list constructor, whose name came from GetControlName. The payload passed in is
            ' the result of the payload's own Clone.
            Dim r As New SumsAndCountsTreeObject(_pPayload.Clone(), _panelType, _canDrop)
            r.Name = Name
            Return r
        End Function

#End Region

    End Class

End Namespace
