' Represents a field's caption as an item that can be dragged onto a designer panel. The
' constructor builds a label control name from the display name, or from the field name when the
' display name is blank, then renames it until it is not a reserved word. The drop check and the
' generated tag both read that name. Clone and CloneWithName build through the constructor, then
' copy the table binding and overwrite the name, so each copy keeps the name chosen by the caller.
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer

Namespace DesignerUI
    Friend Class FieldLabelTreeObject
        Inherits DragNDropObject

#Region "Constructor"
        Public Sub New(ByVal name As String, ByVal fieldName As String, ByVal canDrop As Boolean)

            Me._fieldName = fieldName
            ' A blank or whitespace display name falls back to the FieldName property, which
            ' returns the placeholder "FieldName" when the field name itself is blank.
            If name Is Nothing OrElse name.Trim = "" Then
                Me._name = PanelBuilder.GetFieldLabelName(Me.FieldName)
            Else
                Me._name = PanelBuilder.GetFieldLabelName(name)
            End If

            ' On a collision with a reserved word, the counter is appended to the raw fieldName
            ' argument, not to the derived label name. For example, field Order whose derived name
            ' is reserved becomes Order1, then Order2, and so on until IsReserved returns False.
            Dim i As Integer = 1
            Dim orgFieldName As String = fieldName
            While GalvaVik.Designer.ReservedWords.Instance.IsReserved(Me._name)
                Me._name = orgFieldName & i.ToString()
                i += 1
            End While

            Me._canDrop = canDrop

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

        ''' <summary>
        ''' The section is ignored: the drop decision is fixed by the flag given at construction.
        ''' </summary>
        Public Overrides Function CanDrop(ByVal sectionName As RowSectionType) As Boolean
            Return Me._canDrop
        End Function

        Public Overrides ReadOnly Property ObjectType() As String
            Get
                Return "FieldLabel"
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

        Friend Property DatabaseTable() As DatabaseTable
            Get
                Return Me._databaseTable
            End Get
            Set(ByVal Value As DatabaseTable)
                Me._databaseTable = Value
            End Set
        End Property

        ''' <summary>
        ''' DatabaseTable must be assigned before TableName or TableAliasName is read, because
        ''' neither checks it for Nothing.
        ''' </summary>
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

        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                ' When order-sort generation is enabled, any name without "Label" in it gives an
                ' ORDERSORT tag instead of a FIELDLABEL tag. For example, a name changed to Order1
                ' by the reserved-word loop gives ORDERSORT.
                If AppWizardUtils.ShouldGenerateOrderSort AndAlso Not Me.Name.Contains("Label") Then
                    Return New String() {"<GEN:ORDERSORT NAME=""" & Me._name & """ />"}
                Else
                    Return New String() {"<GEN:FIELDLABEL NAME=""" & Me._name & """ />"}
                End If
            End Get
        End Property

        Friend Function Clone() As FieldLabelTreeObject
            ' The constructor derives and checks the name again, so _name is overwritten
            ' afterwards to keep the source's current name, including any rename made through
            ' Name.
            Dim flto As New FieldLabelTreeObject(Name, FieldName, Me._canDrop)
            flto._databaseTable = Me._databaseTable
            flto._name = Me._name
            Return flto
        End Function

        ''' <summary>
        ''' Gets the clone of this object with the new name assigned (for OnBeginDrag event
        ''' where the real FieldLabelTreeObject is dragged from Roster treeview)
        ''' </summary>
        ''' <param name="newName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function CloneWithName(ByVal newName As String) As FieldLabelTreeObject
            ' Here the caller's name wins. It goes into the constructor and is then assigned as
            ' given, replacing the derived, reserved-word-adjusted result.
            Dim flto As New FieldLabelTreeObject(newName, FieldName, Me._canDrop)
            flto._databaseTable = Me._databaseTable
            flto._name = newName
            Return flto
        End Function
#End Region

#Region "Private Variables"
        Private _databaseTable As DatabaseTable
#End Region
    End Class
End Namespace
