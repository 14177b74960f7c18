' Represents a field's data control as a draggable designer item. It is named the same way as the
' label item: a derived value name, then a counter suffix if that name is reserved. It also keeps
' the panel type it came from, and that panel type drives the drop check. Record panels accept the
' item whenever the construction flag allows it. Table panels also require the target to be inside
' the item template, which is looked up from the main form's current design page and layout.
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer


Namespace DesignerUI
    Friend Class FieldValueTreeObject
        Inherits DragNDropObject


#Region "Constructor"
        Public Sub New(ByVal name As String _
                        , ByVal fieldName As String _
                        , ByVal canDrop As Boolean _
                        , ByVal panelType As String)
            Me._fieldName = fieldName
            ' Unlike the label item, FieldName here returns the stored field name unchanged, so a
            ' blank field name is passed to GetFieldValueName as it is.
            If name Is Nothing OrElse name.Trim = "" Then
                Me._name = Designer.PanelBuilder.GetFieldValueName(Me.FieldName)
            Else
                Me._name = Designer.PanelBuilder.GetFieldValueName(name)
            End If

            Dim i As Integer = 1
            Dim orgFieldName As String = fieldName
            ' The counter goes on the original fieldName argument, so field Qty gives Qty1, then
            ' Qty2, until the name is no longer reserved.
            While Designer.ReservedWords.Instance.IsReserved(Me._name)
                Me._name = orgFieldName & i.ToString()
                i += 1
            End While

            Me._canDrop = canDrop
            Me._panelType = panelType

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
            ' The current design page and its data layout are reached through the MainForm
            ' singleton, so a design page with a current layout must be open when this runs.
            Dim mf As MainForm = Main.MainForm.Instance
            Dim daPage As DesignAndPreviewPage = mf.CurrentDesignAndPreviewPage
            Dim dl As Designer.DataLayout = daPage.blockEditor.CurrentDataLayout
            Dim isInsideTemplateForBlankPanel As Boolean
            ' Blank-panel layouts use the page-wide blank-panel check. Other layouts ask whether
            ' the given section is inside the current layout's item template.
            If dl.Type = LayoutType.BlankPanel Then
                isInsideTemplateForBlankPanel = DesignAndPreviewPage.GetInsideItemTemplateForBlankPanel()
            Else
                isInsideTemplateForBlankPanel = (daPage.GetInsideitemTemplateOfCurrentLayout(sectionName))
            End If

            ' If the panel type is neither a record panel nor a table panel, no Return runs and
            ' the function gives the Boolean default, False.
            If PanelTemplateManager.IsRecordPanel(_panelType) Then
                Return Me._canDrop
            ElseIf PanelTemplateManager.IsTablePanel(_panelType) Then
                ' For example, a table-panel value dropped into a section outside the item
                ' template gives False even when _canDrop is True.
                Return (isInsideTemplateForBlankPanel AndAlso Me._canDrop)
            End If
        End Function

        Public Overrides ReadOnly Property ObjectType() As String
            Get
                Return "FieldValue"
            End Get
        End Property

        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                Return New String() {"<GEN:FIELDVALUE NAME=""" & Me._name & """ />"}
            End Get
        End Property

        Public Overrides ReadOnly Property FieldName() As String
            Get
                Return Me._fieldName
            End Get
        End Property

        Friend Property DatabaseTable() As DatabaseTable
            Get
                Return Me._databaseTable
            End Get
            Set(ByVal Value As DatabaseTable)
                Me._databaseTable = Value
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

        Public Overrides ReadOnly Property TableName() As String
            Get
                Return Me._databaseTable.TableName
            End Get
        End Property

        Public Overrides ReadOnly Property TableAliasName() As String
            Get
                Return Me._databaseTable.TableAlias
            End Get
        End Property

        Friend Function Clone() As FieldValueTreeObject
            ' The constructor derives the name again from Name, so _name is copied afterwards to
            ' match the source exactly.
            Dim fvto As New FieldValueTreeObject(Name, FieldName, Me._canDrop, Me._panelType)
            fvto._databaseTable = Me._databaseTable
            fvto._name = Me._name
            Return fvto
        End Function
#End Region

#Region "Private Variables"
        Private _databaseTable As DatabaseTable
        ''' <summary>
        ''' The panel-type text tested by IsRecordPanel and IsTablePanel in CanDrop.
        ''' </summary>
        Private _panelType As String
#End Region
    End Class
End Namespace
