' Represents page totals, grand totals and their caption labels as draggable designer items. The
' constructor turns a table's unique name into a VB-safe code name and builds the control name
' from it and the total type. The same total type later selects the tag: a FIELDSTATISTIC tag
' scoped to all pages or to the current page, or a plain Text tag. The drop check rejects record
' panels and any drop inside the item template. Clone copies back the table name, control name and
' binding that the constructor would otherwise work out again.
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer

Namespace DesignerUI
    Friend Class TotalsTreeObject
        Inherits DragNDropObject

#Region "Constructor"
        Public Sub New(ByVal uniqueName As String, ByVal fieldName As String, ByVal totalType As String, ByVal canDrop As Boolean)
            _tableName = ""
            Me._fieldName = fieldName
            Me._totalType = totalType
            Me._uniqueName = uniqueName
            Dim tableCodeName As String
            ' When uniqueName is Nothing or empty, tableCodeName stays Nothing, and & treats
            ' Nothing as an empty string, so the names reduce to values such as PageTotal.
            If Not uniqueName = "" Then
                tableCodeName = Designer.TableNamingManager.GetTableNameFromTableUniqueName(uniqueName)
                tableCodeName = BaseClasses.Data.BaseColumn.GetVbName(tableCodeName)
            End If
            ' Spaces are removed from the joined text; for example, code name Orders with "Page
            ' Total" gives OrdersPageTotal.
            If _totalType = "Page Total" Then
                Me._name = (tableCodeName & "Page Total").Replace(" ", "")
            ElseIf _totalType = "Grand Total" Then
                Me._name = (tableCodeName & "Grand Total").Replace(" ", "")
            ElseIf _totalType = "PageTotalLabel" Then
                If uniqueName Is Nothing OrElse uniqueName.Trim = "" Then
                    Me._name = "PageTotalLabel"
                Else
                    Me._tableName = uniqueName
                    Me._name = "PageTotalLabel"
                End If
            ElseIf _totalType = "GrandTotalLabel" Then
                If uniqueName Is Nothing OrElse uniqueName.Trim = "" Then
                    Me._name = "GrandTotalLabel"
                Else
                    Me._tableName = uniqueName
                    Me._name = "GrandTotalLabel"
                End If
            Else
                ' Any other total type gives the code name followed by Total, for example
                ' OrdersTotal.
                Me._name = tableCodeName & "Total"
            End If
            Me._canDrop = canDrop
        End Sub
#End Region

#Region "Properties"

        Friend ReadOnly Property UniqueName() As String
            Get
                ' A blank unique name is replaced by FieldName the first time this getter is read,
                ' so reading it changes state. FieldName is the placeholder "FieldName" when the
                ' field is blank too.
                If Me._uniqueName Is Nothing OrElse Me._uniqueName.Trim = "" Then
                    Me._uniqueName = Me.FieldName
                End If
                Return Me._uniqueName
            End Get
        End Property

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
            Dim mf As MainForm = Main.MainForm.Instance
            Dim pg As DesignAndPreviewPage = mf.CurrentDesignAndPreviewPage
            Dim dl As Designer.DataLayout = pg.blockEditor.CurrentDataLayout
            Dim isInsideTemplateForBlankPanel As Boolean

            ' The check uses the panel prototype currently open in the block editor, not this
            ' item's data, and it runs before the layout type is consulted.
            If Designer.PanelTemplateManager.IsRecordPanel(pg.blockEditor.PanelProtoType.PanelType) Then 'If it's Record Panel , don't show it.
                Return False
            ElseIf dl.Type = LayoutType.BlankPanel Then
                isInsideTemplateForBlankPanel = DesignAndPreviewPage.GetInsideItemTemplateForBlankPanel()
            Else
                ' Outside blank panels, only a Record section counts as inside the item template.
                ' Totals are therefore allowed only in other sections, and then only if _canDrop
                ' allows them.
                isInsideTemplateForBlankPanel = sectionName = RowSectionType.Record
            End If

            If isInsideTemplateForBlankPanel Then

                Return False

            End If

            Return Me._canDrop

        End Function

        Public Overrides ReadOnly Property ObjectType() As String
            Get
                Return "Totals"
            End Get
        End Property

        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                Dim html As String = ""
                ' "Grand Total" maps to Scope AllPages and "Page Total" to CurrentPage. Both label
                ' types and any other type get a Text tag.
                If Me._totalType = "Grand Total" Then
                    html = "<GEN:FIELDSTATISTIC Name=""" & Me._name & """ Scope=""AllPages"" />"
                ElseIf Me._totalType = "Page Total" Then
                    html = "<GEN:FIELDSTATISTIC Name=""" & Me._name & """ Scope=""CurrentPage"" />"
                Else
                    html = "<GEN:Text Name=""" & Me._name & """ />"
                End If
                Return New String() {html}
            End Get
        End Property

        Public Overrides ReadOnly Property FieldName() As String
            Get
                If Me._fieldName Is Nothing OrElse Me._fieldName.Trim = "" Then
                    Return "FieldName"
                Else
                    Return Me._fieldName
                End If
            End Get
        End Property

        Friend Property DatabaseTable() As Designer.DatabaseTable
            Get
                Return Me._databaseTable
            End Get
            Set(ByVal Value As Designer.DatabaseTable)
                Me._databaseTable = Value
            End Set
        End Property

        ''' <summary>
        ''' Uses the bound DatabaseTable when there is one. Otherwise it returns _tableName, which
        ''' is empty except for label types built with a unique name.
        ''' </summary>
        Public Overrides ReadOnly Property TableName() As String
            Get
                If Me._databaseTable IsNot Nothing Then
                    Return Me._databaseTable.TableName
                Else
                    Return Me._tableName
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property TableAliasName() As String
            Get
                If Me._databaseTable IsNot Nothing Then
                    Return Me._databaseTable.TableAlias
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Friend ReadOnly Property TotalType() As String
            Get
                Return Me._totalType
            End Get
        End Property

        Friend Function Clone() As TotalsTreeObject
            ' UniqueName may already hold FieldName because of its fallback, so the constructor
            ' may derive a different code name. The table name, name and binding are copied
            ' afterwards so the copy matches the source.
            Dim tto As New TotalsTreeObject(Me.UniqueName, Me.FieldName, Me.TotalType, _canDrop)
            tto._databaseTable = Me._databaseTable
            tto._tableName = Me._tableName
            tto._name = Me._name

            Return tto
        End Function

#End Region

#Region "Private Variables"
        Private _databaseTable As Designer.DatabaseTable
        Private _tableName As String
        Private _fieldName As String
        Private _totalType As String
        Private _uniqueName As String
        Private _name As String
        Private _canDrop As Boolean
#End Region
    End Class
End Namespace
