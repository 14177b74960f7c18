' Defines the objects carried when designer tree items are dragged onto a page: table panels,
' third-party controls, field values, field labels, and sums or counts. Each class derives from
' DragNDropObject and supplies a name, an object-type string, a GEN tag prototype that is inserted
' into the markup when the item is dropped, and a CanDrop answer for each row section. Several
' CanDrop methods read the current layout and block-editor prototype from Main.MainForm.Instance
' at call time, so the same object can be accepted in one editor state and refused in another.
' Each Clone shadows the base version and rebuilds the object through its constructor, which can
' recompute the name, so most of them copy the name back afterwards.
#Region "Namespace Imports"

Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Collections
Imports System.Windows.Forms
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Windows.Forms.VisualStyles
Imports System.Drawing.Drawing2D

Imports GalvaVik.Designer

Imports ComponentFactory.Krypton.Toolkit

Imports DevComponents
Imports DevComponents.DotNetBar
Imports DevComponents.Editors
Imports DevComponents.Tree
Imports System.IO
Imports System.Web.UI
Imports System.Collections.Generic
Imports Microsoft.Win32
Imports BaseClasses.Utils


Imports System.Runtime.InteropServices
Imports System.Web.UI.WebControls

#End Region

Namespace DesignerUI
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     This class represents the table name (in the web form) that represent the panel object in the treeview
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Friend Class PanelsTreeObject
        Inherits DragNDropObject

#Region "Constructors"

        ''' <summary>
        ''' The name is the table code name followed by the control type for the dropped panel type;
        ''' if GetControlType gives "", the name is just the code name and the panel type falls back
        ''' to "ShowTableUnRelated".
        ''' </summary>
        Public Sub New(ByVal panelGroupingType As ReportFormTab.PanelGroupingType, ByVal panelWhereToDropType As LayoutType, ByVal panelBeingDroppedType As String, ByVal tableName As String, ByVal tableCodeName As String, Optional ByVal fKey As GalvaVik.Designer.SchemaManagement.ForeignKey = Nothing, Optional ByVal canDrop As Boolean = False, Optional ByVal listOfParentsOfManyToManyTable As ArrayList = Nothing)
            _fk = fKey
            _listOfFks = listOfParentsOfManyToManyTable
            _canDrop = canDrop
            _panelGroupingType = panelGroupingType
            _tableName = tableName
            _tableCodeName = tableCodeName
            _panelWhereToDropType = panelWhereToDropType
            _name = tableCodeName & BlockEditor.ToolBoxPanelStyles.GetControlType(panelBeingDroppedType)
            If (BlockEditor.ToolBoxPanelStyles.GetControlType(panelBeingDroppedType) <> "") Then
                _panelType = panelBeingDroppedType
            Else
                _panelType = "ShowTableUnRelated"
            End If
        End Sub

        ''' <summary>
        ''' Builds a droppable object that has only a name; the table, panel type and grouping are
        ''' left at their defaults.
        ''' </summary>
        Public Sub New(ByVal name As String)
            _name = name
            _canDrop = True
        End Sub

#End Region

#Region "Properties"

        Friend Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal Value As String)
                _name = Value
            End Set
        End Property

        ''' <summary>
        ''' The base class expects an array, and this object always supplies exactly one name.
        ''' </summary>
        Public Overrides ReadOnly Property Names() As String()
            Get
                Dim values(0) As String
                values(0) = _name
                Return values
            End Get
        End Property

        ''' <summary>
        ''' A many-to-many item may go into the header only when the block editor's prototype panel
        ''' is a table panel that is not itself many-to-many and whose device size is not Small; in
        ''' every other case the stored drop flag decides.
        ''' </summary>
        Public Overrides Function CanDrop(ByVal sectionName As Designer.RowSectionType) As Boolean
            If PanelGroupingType = ReportFormTab.PanelGroupingType.ManyToMany AndAlso
                PanelTemplateManager.IsTablePanel(Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.PanelType) AndAlso
                Not PanelTemplateManager.IsManyToManyPanel(Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.PanelType) AndAlso
                Not Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Small Then

                Select Case sectionName
                    Case RowSectionType.Header
                        Return True
                    Case Else
                        Return _canDrop
                End Select
            Else
                Return _canDrop
            End If


        End Function

        Public Overrides ReadOnly Property ObjectType() As String
            Get
                Return "Panel"
            End Get
        End Property

        ''' <summary>
        ''' With no blank-panel type set, a panel type containing "table", "gallery" or "manytomany"
        ''' (case-insensitive) produces a TABLE tag and any other produces a RECORD tag, e.g.
        ''' "ShowTableUnRelated" gives &lt;GEN:TABLE NAME="..."/&gt;. Any non-empty blank-panel type
        ''' produces a PANEL tag instead.
        ''' </summary>
        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                Dim value As String = ""
                If BlankPanelObjectType = "" Then
                    If BaseClasses.Utils.StringUtils.InvariantLCase(_panelType).Contains("table") OrElse
                        BaseClasses.Utils.StringUtils.InvariantLCase(_panelType).Contains("gallery") OrElse
                        BaseClasses.Utils.StringUtils.InvariantLCase(_panelType).Contains("manytomany") Then
                        value = "<GEN:TABLE NAME=""" & _name & """/>"
                    Else
                        value = "<GEN:RECORD NAME=""" & _name & """/>"
                    End If
                Else
                    value = "<GEN:PANEL NAME=""" & _name & """/>"
                End If

                Dim values(0) As String
                values(0) = value
                Return values
            End Get
        End Property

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
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property FieldName() As String
            Get
                Return Nothing
            End Get
        End Property

        Friend Property FK() As GalvaVik.Designer.SchemaManagement.ForeignKey
            Get
                Return _fk
            End Get
            Set(ByVal Value As GalvaVik.Designer.SchemaManagement.ForeignKey)
                _fk = Value
            End Set
        End Property

        Friend Property ListOfFks() As ArrayList
            Get
                Return _listOfFks
            End Get
            Set(ByVal Value As ArrayList)
                _listOfFks = Value
            End Set
        End Property

        Friend Property PanelGroupingType() As ReportFormTab.PanelGroupingType
            Get
                Return _panelGroupingType
            End Get
            Set(ByVal Value As ReportFormTab.PanelGroupingType)
                _panelGroupingType = Value
            End Set
        End Property

        Friend Property PanelType() As String
            Get
                Return _panelType
            End Get
            Set(ByVal Value As String)
                _panelType = Value
            End Set
        End Property

        ''' <summary>
        ''' The constructor recomputes the name from the code name and panel type, so Name is copied
        ''' afterwards to keep any name set later; the key, key list and connection are shared
        ''' references, not copies.
        ''' </summary>
        Friend Shadows Function Clone() As PanelsTreeObject
            Dim newPanelsTreeObject As New PanelsTreeObject(_panelGroupingType, _panelWhereToDropType, PanelType, _tableName, _tableCodeName, _fk, _canDrop, _listOfFks)
            newPanelsTreeObject.Name = Name
            newPanelsTreeObject.IsRelated = IsRelated
            newPanelsTreeObject.ToolBoxStyle = ToolBoxStyle
            newPanelsTreeObject.DatabaseConnection = DatabaseConnection
            newPanelsTreeObject.ToolBoxStyle = ToolBoxStyle
            newPanelsTreeObject.BlankPanelObjectType = BlankPanelObjectType
            Return newPanelsTreeObject
        End Function
        Friend Property IsRelated() As Boolean
            Get
                Return _isRelated
            End Get
            Set(ByVal Value As Boolean)
                _isRelated = Value
            End Set
        End Property
        Friend Property ToolBoxStyle() As ToolBoxStyle
            Get
                Return _ToolboxStyle
            End Get
            Set(ByVal Value As ToolBoxStyle)
                _ToolboxStyle = Value
            End Set

        End Property
        Friend Property DatabaseConnection() As BaseClasses.Configuration.DatabaseConnection
            Get
                Return _dbconn
            End Get
            Set(ByVal Value As BaseClasses.Configuration.DatabaseConnection)
                _dbconn = Value
            End Set
        End Property
        Friend Property BlankPanelObjectType() As String
            Get
                Return _blankPanelObjectType
            End Get
            Set(ByVal Value As String)
                _blankPanelObjectType = Value
            End Set
        End Property
#End Region

#Region "Private Properties"

        ''' <summary>
        ''' Set at construction and used as the GEN tag name; it can be overwritten through Name.
        ''' </summary>
        Private _name As String
        Private _fk As GalvaVik.Designer.SchemaManagement.ForeignKey
        Private _listOfFks As ArrayList
        ''' <summary>
        ''' This value is returned by CanDrop except in the many-to-many header case.
        ''' </summary>
        Private _canDrop As Boolean
        Private _tableName As String
        Private _tableCodeName As String
        Private _panelWhereToDropType As LayoutType
        Private _panelGroupingType As ReportFormTab.PanelGroupingType
        ''' <summary>
        ''' Tested by substring in GetGenTagPrototype, so its wording decides whether the tag is
        ''' TABLE or RECORD.
        ''' </summary>
        Private _panelType As String
        Private _isRelated As Boolean = False
        Private _ToolboxStyle As Designer.ToolBoxStyle
        Private _dbconn As BaseClasses.Configuration.DatabaseConnection
        ''' <summary>
        ''' Starts as "" so the TABLE/RECORD branch applies until a caller sets a blank-panel type.
        ''' </summary>
        Private _blankPanelObjectType As String = ""
#End Region

    End Class

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     This class represents the third party name (in the web form) 
    '''     that represent the third party object in the treeview
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Friend Class ThirdPartyTreeObject
        Inherits DragNDropObject

#Region "Constructors"

        ''' <summary>
        ''' The html passed in is stored and later returned unchanged as the GEN tag prototype.
        ''' </summary>
        Public Sub New(ByVal controlName As String, ByVal fileInfo As FileInfo, ByVal html As String,
                       ByVal canDrop As Boolean, ByVal codeBlock As CodeBlock, ByVal thirdPartyObjectType As String)
            _name = controlName
            _html = html
            _fileInfo = fileInfo
            _canDrop = canDrop
            _ThirdPartyobjectType = thirdPartyObjectType
            _codeBlock = codeBlock
        End Sub

#End Region

#Region "Properties"

        Friend Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal Value As String)
                _name = Value
            End Set
        End Property

        Friend Property HTML() As String
            Get
                Return _html
            End Get
            Set(ByVal Value As String)
                _html = Value
            End Set
        End Property

        ''' <summary>
        ''' A third-party control can never be dropped into a header section; elsewhere the stored
        ''' flag decides.
        ''' </summary>
        Public Overrides Function CanDrop(ByVal sectionName As Designer.RowSectionType) As Boolean
            Select Case sectionName
                Case RowSectionType.Header
                    Return False
                Case Else
                    Return _canDrop
            End Select
        End Function

        Public Overrides ReadOnly Property Names() As String()
            Get
                Dim values(0) As String
                values(0) = _name
                Return values
            End Get
        End Property

        Public Overrides ReadOnly Property FieldName() As String
            Get
                Return Nothing
            End Get
        End Property

        Friend ReadOnly Property FileInfo() As FileInfo
            Get
                Return _fileInfo
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType() As String
            Get
                Return "ThirdParty"
            End Get
        End Property

        ''' <summary>
        ''' Unlike the other tree objects, the tag is the caller-supplied markup, so an empty html
        ''' yields an empty tag.
        ''' </summary>
        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                Dim values(0) As String
                values(0) = _html
                Return values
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

        ''' <summary>
        ''' The file info and code block are passed through to the constructor, so the clone refers
        ''' to the same objects as the original.
        ''' </summary>
        Friend Shadows Function Clone() As ThirdPartyTreeObject
            Dim newThirdPartyTreeObject As New ThirdPartyTreeObject(_name, _fileInfo, _html, _canDrop, _codeBlock, _ThirdPartyobjectType)
            Return newThirdPartyTreeObject
        End Function


        Friend ReadOnly Property ThirdPartyObjectType() As String
            Get
                Return _ThirdPartyobjectType
            End Get
        End Property

        Friend Property CodeBlock() As CodeBlock
            Get
                Return _codeBlock
            End Get
            Set(ByVal Value As CodeBlock)
                _codeBlock = Value
            End Set
        End Property

#End Region

#Region "Private Members"

        Private _name As String
        Private _html As String = ""
        Private _canDrop As Boolean
        Private _tableName As String
        Private _ThirdPartyobjectType As String = "ThirdParty"
        Private _fileInfo As FileInfo
        Private _codeBlock As CodeBlock
#End Region

    End Class

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     This class represents the tree node that represents fields values
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Friend Class FieldValueTreeObject
        Inherits DragNDropObject

#Region "Constructors"

        ''' <summary>
        ''' The name comes from PanelBuilder.GetFieldValueName applied to the given name, or to the
        ''' field name when the given name is blank. Reserved names are then replaced by the raw
        ''' field name plus a counter.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal fieldName As String, ByVal canDrop As Boolean, ByVal panelType As String)
            _fieldName = fieldName
            If ((name Is Nothing) OrElse (name.Trim() = "")) Then
                _name = PanelBuilder.GetFieldValueName(Me.FieldName)
            Else
                _name = PanelBuilder.GetFieldValueName(name)
            End If
            Dim disambiguationIndex As Integer = 1
            Dim baseName As String = fieldName
            ' If the formatted name is reserved, the loop tries fieldName & "1", then fieldName &
            ' "2", and so on until IsReserved is false, e.g. field "Date" gives "Date1".
            While ReservedWords.Instance.IsReserved(_name)
                _name = baseName & disambiguationIndex.ToString
                disambiguationIndex += 1
            End While

            _canDrop = canDrop
            _panelType = panelType
        End Sub

#End Region

#Region "Properties"

        Friend Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal Value As String)
                _name = Value
            End Set
        End Property

        Public Overrides ReadOnly Property Names() As String()
            Get
                Dim values(0) As String
                values(0) = _name
                Return values
            End Get
        End Property

        ''' <summary>
        ''' The item-template flag comes from the blank-panel helper for blank-panel layouts and
        ''' from the current layout's section otherwise. Record panels accept the item whenever the
        ''' stored flag allows, table panels only inside the item template, and any other panel type
        ''' never.
        ''' </summary>
        Public Overrides Function CanDrop(ByVal sectionName As Designer.RowSectionType) As Boolean
            Dim datalayout As DataLayout = Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentDataLayout
            Dim inItemtemplate As Boolean
            If datalayout.Type = LayoutType.BlankPanel Then
                inItemtemplate = DesignAndPreviewPage.GetInsideItemTemplateForBlankPanel()
            Else
                inItemtemplate = Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(sectionName)
            End If
            If PanelTemplateManager.IsRecordPanel(_panelType) Then
                Return _canDrop
            ElseIf PanelTemplateManager.IsTablePanel(_panelType) Then
                Return (inItemtemplate AndAlso _canDrop)
            Else
                Return False
            End If
        End Function

        Public Overrides ReadOnly Property ObjectType() As String
            Get
                Return "FieldValue"
            End Get
        End Property

        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                Dim values(0) As String
                values(0) = "<GEN:FIELDVALUE NAME=""" & _name & """ />"
                Return values
            End Get
        End Property

        Public Overrides ReadOnly Property FieldName() As String
            Get
                Return _fieldName
            End Get
        End Property

        Friend Property DatabaseTable() As DatabaseTable
            Get
                Return _databaseTable
            End Get
            Set(ByVal Value As DatabaseTable)
                _databaseTable = Value
            End Set
        End Property
        Friend Property PanelType() As String
            Get
                Return _panelType
            End Get
            Set(ByVal Value As String)
                _panelType = Value
            End Set
        End Property
        ''' <summary>
        ''' Reads from the table set through DatabaseTable, which the constructor does not assign.
        ''' </summary>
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
        ''' <summary>
        ''' The current name passes through the constructor's formatting and reserved-word loop
        ''' again, so it is overwritten afterwards to keep the exact name; the table reference is
        ''' shared.
        ''' </summary>
        Friend Shadows Function Clone() As FieldValueTreeObject
            Dim newFieldValueTreeObject As New FieldValueTreeObject(Me.Name, Me.FieldName, _canDrop, _panelType)
            newFieldValueTreeObject._databaseTable = _databaseTable
            newFieldValueTreeObject._name = _name
            Return newFieldValueTreeObject
        End Function
#End Region

#Region "Private Members"

        Private _name As String
        Private _fieldName As String
        Private _databaseTable As DatabaseTable
        Private _canDrop As Boolean
        Private _panelType As String
#End Region

    End Class

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     This class represents the tree node that represents fields labels
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Friend Class FieldLabelTreeObject
        Inherits DragNDropObject

#Region "Constructors"

        ''' <summary>
        ''' Same naming rules as the field-value object, but uses GetFieldLabelName.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal fieldName As String, ByVal canDrop As Boolean)
            _fieldName = fieldName
            If ((name Is Nothing) OrElse (name.Trim() = "")) Then
                _name = PanelBuilder.GetFieldLabelName(Me.FieldName)
            Else
                _name = PanelBuilder.GetFieldLabelName(name)
            End If
            Dim disambiguationIndex As Integer = 1
            Dim baseName As String = fieldName
            ' Reserved label names are replaced by the raw field name plus 1, 2, … until one is
            ' free.
            While ReservedWords.Instance.IsReserved(_name)
                _name = baseName & disambiguationIndex.ToString
                disambiguationIndex += 1
            End While
            _canDrop = canDrop
        End Sub

#End Region

#Region "Properties"

        Friend Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal Value As String)
                _name = Value
            End Set
        End Property

        Public Overrides ReadOnly Property Names() As String()
            Get
                Dim values(0) As String
                values(0) = _name
                Return values
            End Get
        End Property

        ''' <summary>
        ''' Unlike field values, labels ignore the section and panel type and rely only on the
        ''' stored flag.
        ''' </summary>
        Public Overrides Function CanDrop(ByVal sectionName As Designer.RowSectionType) As Boolean
            Return _canDrop
        End Function

        Public Overrides ReadOnly Property ObjectType() As String
            Get
                Return "FieldLabel"
            End Get
        End Property

        ''' <summary>
        ''' A blank field name is reported as the literal "FieldName", so a clone of such a label
        ''' carries "FieldName" as its field name.
        ''' </summary>
        Public Overrides ReadOnly Property FieldName() As String
            Get
                If ((_fieldName Is Nothing) OrElse (_fieldName.Trim() = "")) Then
                    Return "FieldName"
                Else
                    Return _fieldName
                End If
            End Get
        End Property

        Friend Property DatabaseTable() As DatabaseTable
            Get
                Return _databaseTable
            End Get
            Set(ByVal Value As DatabaseTable)
                _databaseTable = Value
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
                Dim values(0) As String
                values(0) = "<GEN:FIELDLABEL NAME=""" & _name & """ />"
                Return values
            End Get
        End Property
        ''' <summary>
        ''' The name is forced back after construction because the constructor would reformat it.
        ''' </summary>
        Friend Shadows Function Clone() As FieldLabelTreeObject
            Dim newFieldLabelTreeObject As New FieldLabelTreeObject(Me.Name, Me.FieldName, _canDrop)
            newFieldLabelTreeObject._databaseTable = _databaseTable
            newFieldLabelTreeObject._name = _name
            Return newFieldLabelTreeObject
        End Function

        ''' <summary>
        ''' The new name goes through the constructor's formatting and is then assigned directly, so
        ''' the clone ends up with newName exactly as given.
        ''' </summary>
        Friend Shadows Function CloneWithName(ByVal newName As String) As FieldLabelTreeObject
            Dim newFieldLabelTreeObject As New FieldLabelTreeObject(newName, Me.FieldName, _canDrop)
            newFieldLabelTreeObject._databaseTable = _databaseTable
            newFieldLabelTreeObject._name = newName
            Return newFieldLabelTreeObject
        End Function

#End Region

#Region "Private Members"

        Private _name As String
        Private _fieldName As String
        Private _databaseTable As DatabaseTable
        Private _canDrop As Boolean
#End Region

    End Class

    Friend Class SumsAndCountsTreeObject
        Inherits DragNDropObject


#Region "Constructors"
        ''' <summary>
        ''' Builds from an existing payload; the name is the table code name, target field and
        ''' action string joined together.
        ''' </summary>
        Public Sub New(ByVal pl As BlockEditor.SumsAndCountsPayload, ByVal panelType As String, Optional ByVal canDrop As Boolean = False)
            _pPayload = pl
            _canDrop = canDrop
            _tableName = pl.TargetTable.TableName
            _tablesCodeName = pl.TargetTable.TableCodeName
            _targetField = pl.TargetField
            _panelType = panelType
            ' Because this name is built differently from the one in the other constructor, the
            ' same aggregate can get different names depending on which constructor made it.
            _name = _tablesCodeName & _targetField & BlockEditor.SumsAndCountsPayload.GetActionString(pl.Action)
        End Sub

        ''' <summary>
        ''' Builds a new payload from the joins, field, action and target table, then names the
        ''' object with CommonUtils.GetControlName.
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
            _name = Designer.CommonUtils.GetControlName(_pPayload)
        End Sub
#End Region

#Region "Properties"
        Friend Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal Value As String)
                _name = Value
            End Set
        End Property

        Public Overrides ReadOnly Property Names() As String()
            Get
                Dim values(0) As String
                values(0) = _name
                Return values
            End Get
        End Property

        ''' <summary>
        ''' Record and table panels both fall back to the stored flag, while any other panel type
        ''' refuses the drop.
        ''' </summary>
        Public Overrides Function CanDrop(ByVal sectionName As Designer.RowSectionType) As Boolean
            Dim datalayout As DataLayout = Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentDataLayout
            Dim inItemtemplate As Boolean
            If datalayout.Type = LayoutType.BlankPanel Then
                inItemtemplate = DesignAndPreviewPage.GetInsideItemTemplateForBlankPanel()
            Else
                inItemtemplate = Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(sectionName)
            End If
            If PanelTemplateManager.IsRecordPanel(_panelType) Then
                Return _canDrop
            ElseIf PanelTemplateManager.IsTablePanel(_panelType) Then
                Return (_canDrop)
            Else
                Return False
            End If
        End Function
        Public Overrides ReadOnly Property ObjectType() As String
            Get
                Return "Reporting"
            End Get
        End Property
        ''' <summary>
        ''' Sums and counts are inserted as LITERAL tags named after the object.
        ''' </summary>
        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                Dim value As String = "<GEN:LITERAL NAME=""" & _name & """/>"
                Dim values(0) As String
                values(0) = value
                Return values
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
        Public Property Payload() As BlockEditor.SumsAndCountsPayload
            Get
                Return _pPayload
            End Get
            Set(ByVal Value As BlockEditor.SumsAndCountsPayload)
                _pPayload = Value
            End Set
        End Property
        Public Overrides ReadOnly Property FieldName() As String
            Get
                Return _targetField
            End Get
        End Property
        Friend Property FK() As GalvaVik.Designer.SchemaManagement.ForeignKey
            Get
                Return _fk
            End Get
            Set(ByVal Value As GalvaVik.Designer.SchemaManagement.ForeignKey)
                _fk = Value
            End Set
        End Property

        Friend ReadOnly Property PanelType() As String
            Get
                Return _panelType
            End Get
        End Property
        ''' <summary>
        ''' The payload is cloned and passed to the payload constructor, which rebuilds the name
        ''' from code name, field and action; Name is then copied so the original name survives.
        ''' </summary>
        Friend Shadows Function Clone() As SumsAndCountsTreeObject
            Dim newProp As New SumsAndCountsTreeObject(_pPayload.Clone, _panelType, _canDrop)
            newProp.Name = Name
            Return newProp
        End Function
#End Region

#Region "Private Members"
        Private _name As String
        Private _fk As GalvaVik.Designer.SchemaManagement.ForeignKey
        Private _canDrop As Boolean
        Private _tableName As String
        Private _tablesCodeName As String
        Private _targetField As String
        ''' <summary>
        ''' Always replaced by one of the constructors, since both assign a payload.
        ''' </summary>
        Private _pPayload As BlockEditor.SumsAndCountsPayload = Nothing
        Private _panelType As String
#End Region

    End Class

End Namespace
