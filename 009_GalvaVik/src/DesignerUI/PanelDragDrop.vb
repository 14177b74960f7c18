' Defines a drop item for a panel dragged onto a page layout, built either for a table with its
' drop target and optional foreign key, or from a bare name. A single private payload field holds
' either a ButtonDescriptors.fl or a ButtonDescriptors.fj. TablePayload and PanelPayload both
' write that shared field and each reads it back only when it has its own type, so setting one
' replaces the other. GetGenTagPrototype looks at that payload and at the drop type name to choose
' between a PANEL, TABLE or RECORD tag.
Imports GalvaVik.Designer

Namespace DesignerUI
    Friend Class PanelDragDrop
        Inherits Global.DesignerBase

        ''' <summary>
        ''' Private nested class, so only PanelDragDrop code creates these items.
        ''' </summary>
        Private Class PanelDropItem
            Implements IDragNDropObject

            ''' <summary>
            ''' Table constructor. The panel name is the table code name followed by what
            ''' ButtonDescriptors.fh.T returns for the dropped panel type; when that result is empty
            ''' the drop type falls back to ShowTableUnRelated. Omitted optional arguments leave the
            ''' foreign key at its type's default and dropping disabled.
            ''' </summary>
            Public Sub New(ByVal panelWhereToDropType As LayoutType, ByVal panelBeingDroppedType As String, ByVal tableNameValue As String, ByVal tableCodeName As String, Optional ByVal fKey As DesignerItemGroup.e = Nothing, Optional ByVal allowDrop As Boolean = False)
                Me._payload = Nothing
                Me._foreignKey = fKey
                Me._canDrop = allowDrop
                Me._tableName = tableNameValue
                Me._tableCodeName = tableCodeName
                Me._dropTargetType = panelWhereToDropType
                ' Example: code name Orders and a T result of "Record" give the panel name
                ' OrdersRecord.
                Me._panelName = tableCodeName & ButtonDescriptors.fh.T(panelBeingDroppedType)
                If ButtonDescriptors.fh.T(panelBeingDroppedType) <> "" Then
                    Me._dropTypeName = panelBeingDroppedType
                Else
                    Me._dropTypeName = "ShowTableUnRelated"
                End If
            End Sub
            ''' <summary>
            ''' Name-only constructor: dropping is always allowed, and the table name, code name,
            ''' drop target, drop type and foreign key all stay at their defaults.
            ''' </summary>
            Public Sub New(ByVal name As String)
                Me._payload = Nothing
                Me._panelName = name
                Me._canDrop = True
            End Sub
            Private _tableCodeName As String
            Private _dropTargetType As LayoutType

            Friend Property PanelName() As String
                Get
                    Return Me._panelName
                End Get
                Set(ByVal newValue As String)
                    Me._panelName = newValue
                End Set
            End Property
            Private _panelName As String

            ''' <summary>
            ''' One-element array holding the current panel name, rebuilt on every read so renames
            ''' through PanelName show up.
            ''' </summary>
            Friend ReadOnly Property Names() As String() Implements IDragNDropObject.Names
                Get
                    Dim sArray(0) As String
                    sArray(0) = Me._panelName
                    Return sArray
                End Get
            End Property

            ''' <summary>
            ''' The section argument is ignored; the flag set by the constructor decides for every
            ''' section.
            ''' </summary>
            Friend Function CanDrop(ByVal sectionName As RowSectionType) As Boolean Implements IDragNDropObject.CanDrop
                Return Me._canDrop
            End Function
            Private _canDrop As Boolean

            Friend ReadOnly Property ObjectType() As String Implements IDragNDropObject.ObjectType
                Get
                    Return "Panels"
                End Get
            End Property

            ''' <summary>
            ''' An fj payload always gives a PANEL tag. Otherwise the lower-cased drop type name
            ''' decides: any name containing "table", such as the ShowTableUnRelated fallback, gives
            ''' TABLE, and any other gives RECORD. Example: name OrdersRecord with drop type
            ''' ShowRecord and no payload gives &lt;GEN:RECORD NAME="OrdersRecord"/&gt;.
            ''' </summary>
            Friend ReadOnly Property GetGenTagPrototype() As String() Implements IDragNDropObject.GetGenTagPrototype
                Get
                    Dim description As String = ""
                    ' TypeOf is False when the payload is Nothing, so an item with no payload
                    ' falls through to the drop type test.
                    If TypeOf Me.Payload Is ButtonDescriptors.fj Then
                        description = "<GEN:PANEL NAME=""" & Me._panelName & """/>"
                    Else
                        ' Lower-casing first makes the match case-insensitive, so ShowTable and
                        ' SHOWTABLE both select TABLE.
                        If BaseClasses.Utils.StringUtils.InvariantLCase(Me._dropTypeName).Contains("table") Then
                            description = "<GEN:TABLE NAME=""" & Me._panelName & """/>"
                        Else
                            description = "<GEN:RECORD NAME=""" & Me._panelName & """/>"
                        End If
                    End If
                    Dim retArr(0) As String
                    retArr(0) = description
                    Return retArr
                End Get
            End Property

            Friend ReadOnly Property TableName() As String Implements IDragNDropObject.TableName
                Get
                    Return Me._tableName
                End Get
            End Property
            Private _tableName As String

            Private ReadOnly Property TableAliasName() As String Implements IDragNDropObject.TableAliasName
                Get
                    Return Nothing
                End Get
            End Property

            ''' <summary>
            ''' Reads Nothing unless the shared payload currently holds an fl, so after PanelPayload
            ''' is assigned this returns Nothing.
            ''' </summary>
            Friend Property TablePayload() As ButtonDescriptors.fl
                Get
                    If TypeOf Me._payload Is ButtonDescriptors.fl Then
                        Return CType(Me._payload, ButtonDescriptors.fl)
                    Else
                        Return Nothing
                    End If
                End Get
                Set(ByVal newValue As ButtonDescriptors.fl)
                    Me._payload = newValue
                End Set
            End Property
            ''' <summary>
            ''' Mirror of TablePayload for fj: assigning here overwrites any table payload, and the
            ''' getter returns Nothing while an fl is stored.
            ''' </summary>
            Friend Property PanelPayload() As ButtonDescriptors.fj
                Get
                    If TypeOf Me._payload Is ButtonDescriptors.fj Then
                        Return CType(Me._payload, ButtonDescriptors.fj)
                    Else
                        Return Nothing
                    End If
                End Get
                Set(ByVal newValue As ButtonDescriptors.fj)
                    Me._payload = newValue
                End Set
            End Property

            ''' <summary>
            ''' Untyped view of the shared field: whichever of the two typed payloads was assigned
            ''' last, or Nothing if neither was.
            ''' </summary>
            Friend ReadOnly Property Payload() As Object Implements IDragNDropObject.Payload
                Get
                    Return Me._payload
                End Get
            End Property
            Private _payload As Object

            Friend ReadOnly Property FieldName() As String Implements IDragNDropObject.FieldName
                Get
                    Return Nothing
                End Get
            End Property

            Friend Property ForeignKey() As DesignerItemGroup.e
                Get
                    Return Me._foreignKey
                End Get
                Set(ByVal newValue As DesignerItemGroup.e)
                    Me._foreignKey = newValue
                End Set
            End Property
            Private _foreignKey As DesignerItemGroup.e

            Friend ReadOnly Property DropTypeName() As String
                Get
                    Return Me._dropTypeName
                End Get
            End Property
            Private _dropTypeName As String

        End Class

    End Class
End Namespace
