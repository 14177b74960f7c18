' Represents a row-level control that can be dragged onto a design layout: an action button, a
' row-select or select-all checkbox, a Go button or a menu button. The constructor turns the oType
' string into the control's name and button object type. CanDrop and GetGenTagPrototype branch on
' the same string to decide where the control may be placed and which GEN tag it produces. CanDrop
' reads the current design page from the main form. Clone rebuilds the object through the
' constructor and then restores the name.
Namespace DesignerUI
    Friend Class RowButtonsTreeObject
        Inherits DragNDropObject

#Region "Public/Friend Methods"

        ''' <summary>
        ''' class constructor
        ''' </summary>
        ''' <param name="tableName"></param>
        ''' <param name="btnProtoType"></param>
        ''' <param name="canDrop"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal tableName As String, ByVal tableCodeName As String, ByVal btnProtoType As Designer.ButtonControl, ByVal canDrop As Boolean, ByVal panelType As String, ByVal oType As String)
            _tableName = tableName
            _tableCodeName = tableCodeName
            _buttonProtoType = btnProtoType
            _canDrop = canDrop
            _panelType = panelType
            _oType = oType

            ' A Button takes its name from the prototype's action type through
            ' PageDefinitionPopulator.GetButtonName, so btnProtoType must be set for that kind;
            ' the other kinds use fixed names and don't read it. An oType outside these five cases
            ' leaves _name Nothing and _buttonObjectType at "Button".
            Select Case Me.OType
                Case "Button"
                    _name = PageDefinitionPopulator.GetButtonName(btnProtoType.ButtonActionType)
                    _buttonObjectType = "Button"
                Case "RowSelectCheckbox"
                    _name = "SelectRow"
                    _buttonObjectType = "RowSelectCheckbox"
                Case "SelectAllCheckbox"
                    _name = "ToggleAll"
                    _buttonObjectType = "SelectAllCheckbox"
                Case "GoButton"
                    _name = "GoButton"
                    _buttonObjectType = "GoButton"
                Case "MenuButton"
                    _name = "MenuButton"
                    _buttonObjectType = "MenuButton"

            End Select
        End Sub

        ''' <summary>
        ''' Determine if the button can be dropped into the section.
        ''' </summary>
        ''' <param name="sectionName">sectionName</param>
        ''' <returns>true if the object can be dropped</returns>
        ''' <remarks>
        ''' </remarks>
        Public Overrides Function CanDrop(ByVal sectionName As Designer.RowSectionType) As Boolean
            ' The page and its current data layout are read without checking for Nothing.
            Dim page As DesignAndPreviewPage = Main.MainForm.Instance.CurrentDesignAndPreviewPage
            Dim selectedDataLayout As Designer.DataLayout = page.blockEditor.CurrentDataLayout

            Dim isInsideItemTemplate As Boolean
            ' Blank panels use the shared page method. For other layouts, only the
            ' InsideItemTemplate section counts as inside, whereas the filter objects ask the page
            ' about each section.
            If selectedDataLayout.Type = Designer.LayoutType.BlankPanel Then
                isInsideItemTemplate = DesignAndPreviewPage.GetInsideItemTemplateForBlankPanel()
            Else
                isInsideItemTemplate = (sectionName = Designer.RowSectionType.InsideItemTemplate)
            End If
            ' Select-all checkboxes and Go buttons may go only outside the item template. Row
            ' checkboxes, Buttons, MenuButtons and any other kind may go only inside it. In each
            ' allowed case the constructor's canDrop flag has the final say.
            If Me.OType = "SelectAllCheckbox" Then
                If isInsideItemTemplate Then
                    Return False
                Else
                    Return Me._canDrop
                End If

            ElseIf Me.OType = "RowSelectCheckbox" Then
                If isInsideItemTemplate Then

                    'If SelectionRow is present on any other ShowSelectedRow object, return false.
                    Dim panelName As String = Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentPanelName
                    Dim compDef As Designer.Cdf.ComponentDefinition = Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
                    Dim attrGroups As Designer.Cdf.ComponentAttributeGroup() = compDef.GetInsideControls(panelName)

                    Dim attrGroup As Designer.Cdf.ComponentAttributeGroup
                    For Each attrGroup In attrGroups
                        ' Both attributes must be present before they are read. A control whose
                        ' Type is "Selection" and whose InsideItemTemplate parses as True is a row
                        ' checkbox already placed in this panel, so a second one is refused.
                        ' Boolean.Parse throws if the attribute text is not True or False.
                        If attrGroup.IsAttributePresent("Type") AndAlso attrGroup.IsAttributePresent("InsideItemTemplate") Then
                            If attrGroup.GetAttribute("Type", Nothing) = "Selection" AndAlso Boolean.Parse(attrGroup.GetAttribute("InsideItemTemplate", Nothing)) = True Then
                                Return False
                            End If
                        End If
                    Next

                    Return Me._canDrop
                Else
                    Return False
                End If
            ElseIf Me.OType = "GoButton" Then
                If isInsideItemTemplate Then
                    Return False
                Else
                    Return Me._canDrop
                End If
            Else
                Return (isInsideItemTemplate AndAlso Me._canDrop)
            End If
        End Function

        ''' <summary>
        ''' Return the generated tag prototype of the button.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                ' MenuButton and unrecognised kinds have no case, so they produce a one-element
                ' array holding an empty string.
                Dim toReturn As String = ""

                Select Case Me.OType
                    Case "Button"
                        toReturn = "<GEN:IMAGEBUTTON Name=""" & Name & """ />"
                    Case "RowSelectCheckbox"

                        ' The row checkbox is marked TYPE="Single"; the select-all checkbox gets
                        ' the same SELECTION tag without that attribute.
                        toReturn = "<GEN:SELECTION NAME=""" & Name & """ TYPE=""Single"" />"
                    Case "SelectAllCheckbox"
                        toReturn = "<GEN:SELECTION NAME=""" & Name & """ />"
                    Case "GoButton"
                        toReturn = "<GEN:BUTTON NAME=""" & Name & """ />"

                End Select

                Return New String() {toReturn}
            End Get
        End Property

#End Region

#Region "Private/Protected Members"
        Private _oType As String = ""
        Private _name As String
        Private _tableName As String
        Private _tableCodeName As String
        Private _buttonProtoType As Designer.ButtonControl
        ''' <summary>
        ''' The constructor always overwrites this default with its canDrop argument.
        ''' </summary>
        Private _canDrop As Boolean = True
        Private _panelType As String
        ''' <summary>
        ''' Keeps "Button" for the Button kind and for an oType that the constructor doesn't
        ''' recognise.
        ''' </summary>
        Private _buttonObjectType As String = "Button"
#End Region

#Region "Public/Friend Properties"
        ''' <summary>
        ''' Returns oType as a string.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property OType() As String
            Get
                Return _oType
            End Get
        End Property

        ''' <summary>
        ''' Sets the panelType.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property PanelType() As String
            Get
                Return _panelType
            End Get
            Set(ByVal value As String)
                _panelType = value
            End Set
        End Property

        ''' <summary>
        ''' Return the Name.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        ''' <summary>
        ''' Return the array of tag names
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property Names() As String()
            Get
                ' A one-element array holding the control name; that element is Nothing when oType
                ' was not recognised.
                Return New String() {_name}
            End Get
        End Property

        ''' <summary>
        ''' Returns null for this object implementation.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property FieldName() As String
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Return the object type.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ObjectType() As String
            Get
                Return ("RowButtons")
            End Get
        End Property

        ''' <summary>
        ''' return the tableName.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property TableName() As String
            Get
                Return _tableName
            End Get
        End Property

        ''' <summary>
        ''' Return the tableAliasName.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property TableAliasName() As String
            Get
                ' not supported
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns tableCodeName.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property TableCodeName() As String
            Get
                Return _tableCodeName
            End Get
            Set(ByVal value As String)
                _tableCodeName = value
            End Set
        End Property

        ''' <summary>
        ''' Clone the row button object.
        ''' </summary>
        ''' <returns>RowButtonsTreeObject</returns>
        ''' <remarks></remarks>
        Friend Function Clone() As RowButtonsTreeObject
            ' The constructor recomputes _name from oType, so the current _name is copied
            ' afterwards to keep any name set through the Name setter.
            Dim toReturn As New RowButtonsTreeObject(Me.TableName, Me.TableCodeName, Me.ButtonProtoType, _canDrop, _panelType, Me.OType)
            toReturn._name = Me._name
            Return toReturn
        End Function

        ''' <summary>
        ''' Returns the ButtonProtoType.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property ButtonProtoType() As Designer.ButtonControl
            Get
                Return _buttonProtoType
            End Get
        End Property

        Friend ReadOnly Property ButtonObjectType() As String
            Get
                Return _buttonObjectType
            End Get
        End Property
#End Region
    End Class
End Namespace
