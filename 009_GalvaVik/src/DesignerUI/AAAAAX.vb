' Keeps per-control state for page and tree-node selection, associated controls, design-mode and
' project-kind flags, file type and attributes, position and timestamps. Two fields are Shared, so
' _s_page_selected and _s_associate_pages are common to every instance while the rest belong to
' one control. The nested eb class holds a caret line and column.
Namespace DesignerUI
Partial Friend Class AAAAAX
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Shared, so a change made through one instance is seen by all of them.
    ''' </summary>
    Friend Shared _s_page_selected As Boolean

    Friend _current_selected_page As String
    Friend _g_design_mode As Boolean
    ''' <summary>
    ''' Starts as Nothing because no list is created here, so it must be assigned before items are
    ''' added.
    ''' </summary>
    Friend _associate_controls As ArrayList
    Friend _b_controls_loaded As Boolean
    ''' <summary>
    ''' Shared and also Nothing until assigned, so it is one list for all instances once set.
    ''' </summary>
    Friend Shared _s_associate_pages As ArrayList
    Friend _current_associate_control As String
    Friend _b_associate_controls As Boolean
    Friend _current_selected_node As AAAAAAN
    Friend _prev_selected_node As AAAAAAN
    Friend _g_is_website_project As Boolean
    Friend _g_is_class_file As Boolean
    Friend _s_file_type As String
    Friend _s_new_file_attributes As FileAttribute

    Friend _i_current_position As Integer
    Friend _g_is_newly_built_page As Boolean
    Friend _modified_date_time As Date

    Friend Class eb
        Friend _i_caret_line As Integer
        Friend _i_caret_column As Integer

        ''' <summary>
        ''' Only the column has a property, so the line is read and written through its field
        ''' directly.
        ''' </summary>
        Friend Property caretColumn() As Integer
            Get
                Return _i_caret_column
            End Get
            Set(ByVal Value As Integer)
                _i_caret_column = Value
            End Set
        End Property

    End Class

End Class
End Namespace
