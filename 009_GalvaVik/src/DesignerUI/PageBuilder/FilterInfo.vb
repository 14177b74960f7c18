Namespace DesignerUI.PageBuilder
    ''' <summary>
    ''' A list filter. Its format decides which template support it needs.
    ''' </summary>
    Friend Class FilterInfo
        Inherits BaseDataInfo

        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum FilterFormatType
            AboveTable
            AboveColumn
            Unknown
        End Enum

        Private _format As FilterFormatType

        ''' <summary>
        ''' Allow to get and set the current filter format type 
        ''' (options are AboveTable or AboveColumn).
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Friend Property Format() As FilterFormatType
            Get
                Return _format
            End Get
            Set(ByVal Value As FilterFormatType)
                If Not InitializingCheck("Set Format") Then
                    Exit Property
                End If
                ' Changing the format marks the filter dirty, and that also marks it shown.
                If _format <> Value Then
                    SetIsDirty()
                End If
                _format = Value
            End Set
        End Property

        ''' <summary>
        ''' Indicate the name of the filter (To filter name).
        ''' </summary>
        ''' <remarks></remarks>
        Friend Property ToFilterName() As String = Nothing

        ''' <summary>
        ''' Indicate the name of the filter (From filter name).
        ''' </summary>
        ''' <remarks></remarks>
        Friend Property FromFilterName() As String = Nothing

        ''' <summary>
        ''' Indicate the displayed text between the two filters.
        ''' </summary>
        ''' <remarks></remarks>
        Friend _RangeFilterText As String = Nothing

        Friend Property RangeFilterText() As String
            Get
                Return _RangeFilterText
            End Get
            Set(ByVal Value As String)
                ' No initialization check and no dirty marking, unlike the other setters.
                _RangeFilterText = Value
            End Set
        End Property

        ''' <summary>
        ''' For aboveColumn filters, this indicates to which column this
        ''' filter belongs. This should be a tag name.
        ''' </summary>
        ''' <remarks></remarks>
        Private _aboveColumnFilterButtonName As String = ""

        ''' <summary>
        ''' If a filter is sortable, this field contains the column name by
        ''' which the list should be sorted.
        ''' </summary>
        ''' <remarks></remarks>
        Private _sortByNameField As String = ""

        ''' <summary>
        ''' Indicate whether we support creation of this info in the current context for the designer.
        ''' For example, we do not support the creation of an aboveColumn filter on a template that
        ''' does not call for it. A designer should check this support for every element he is about
        ''' to create and not create it if this function returns false for it.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Overrides Function IsCreationSupported() As Boolean
            If IsNothing(Me.ParentRecord) Then
                Return False
            End If
            ' Only AboveColumn uses column filter support. AboveTable and Unknown both use table
            ' filter support.
            If Me.Format = FilterInfo.FilterFormatType.AboveColumn Then
                Return Me.ParentRecord.Template.AreAboveColumnFiltersSupported
            Else
                Return Me.ParentRecord.Template.AreAboveTableFiltersSupported
            End If
        End Function

        Friend Sub New(ByVal name As String, ByRef item As HTMLEditor.BaseItem, ByVal format As FilterFormatType, ByVal index As Long)
            MyBase.New(name, item, index)
            ' Assigned directly, so building a filter does not mark it dirty.
            Me._format = format
        End Sub

        Friend Property AboveColumnFilterButtonName() As String
            Get
                Return _aboveColumnFilterButtonName
            End Get
            Set(ByVal Value As String)
                If Not InitializingCheck("Set AboveColumnFilterButtonName") Then
                    Exit Property
                End If
                _aboveColumnFilterButtonName = Value
            End Set
        End Property

        Friend Property SortByName() As String
            Get
                Return _sortByNameField
            End Get
            Set(ByVal Value As String)
                If Not InitializingCheck("Set SortByNameField") Then
                    Exit Property
                End If
                _sortByNameField = Value
            End Set
        End Property
    End Class
End Namespace
