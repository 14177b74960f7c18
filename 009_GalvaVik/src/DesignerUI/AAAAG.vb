' Holds an application's configurable settings: name, directory, namespace, start, robots and
' error pages, layouts, security and database options. It also records who last ran build,
' template, delete-all and layout-move actions, and when. A private ApplicationStateHistory keeps
' states in a Shared list with a current key and index. Its ApplicationState class copies part of
' these fields plus a property hashtable. Build status is Shared through BuildStatus.
Imports GalvaVik.DesignerUI

Imports GalvaVik.Designer.CustomDataGrid


Namespace DesignerUI
Friend Class AAAAG


#Region "Collection of Types"
    ''' <summary>
    ''' 50,000,000 fits easily in an Integer, whose maximum is 2,147,483,647.
    ''' </summary>
    Friend Const MAX_APP_FILE_SIZE As Integer = 50000000
    Friend Const MAX_APP_NODE_COUNT As Integer = 50

#End Region
#Region "Collection of Configurable Properties of an Application"

    Friend _application_name As String
    Friend _s_application_directory As String
    Friend _s_application_namespace As String
    Friend _start_page_layout_definition As GalvaVik.Designer.LayoutDefinition
    Friend _start_page_position As GalvaVik.Designer.CustomDataGrid.Position

    Friend _start_page As String
    Friend _robots_path As String
    Friend _error_page As String

    Friend _response_page_layout_definition As GalvaVik.Designer.LayoutDefinition
    Friend _security As AAAAAJ.dd
    Friend _sa_password As String
    Friend Shared _s_across_pages As Boolean
    Friend _database_type As String
    Friend _is_database_configured As Boolean
    Friend _connection_string As String
    Friend _XLID_column As String
    Friend Shared _s_is_loading As Boolean
    ''' <summary>
    ''' Each DateTime field reads DateTime.MinValue until it is assigned.
    ''' </summary>
    Friend _last_build_time As DateTime
    Friend _last_build_by As String
    Friend _last_template_time As DateTime
    Friend _last_template_by As String
    Friend _last_delete_all_time As DateTime
    Friend _last_delete_all_by As String
    Friend _last_layout_move_page_time As DateTime
    Friend _last_layout_move_page_by As String

    Friend _build_options As GalvaVik.DesignerUI.W.V
    Friend _is_dirty As Boolean
    ''' <summary>
    ''' Private, so only code inside this class can reach the history.
    ''' </summary>
    Private _state_history As ApplicationStateHistory

#End Region
#Region "Build members"
    ''' <summary>
    ''' Shared, so one status applies to every instance and starts as None, the zero member.
    ''' </summary>
    Friend Shared _s_current_build_status As AAAAG.BuildStatus
#End Region
    Friend _config_paths_removed_on_build As ArrayList

    Friend Const DELETE_ALL_KEY As String = "DELETE_ALL"
    Friend _is_build_pending As Boolean

    Private Class ApplicationStateHistory
        ''' <summary>
        ''' Shared, so all histories use one list even though the key and index belong to each
        ''' instance.
        ''' </summary>
        Friend Shared _s_states As ArrayList
        Friend _current_key As String
        Friend _current_index As Integer
        Friend Const MAX_STATES As Integer = 25

        ''' <summary>
        ''' Omits the name, directory, namespace, layouts and build timestamps, so a state covers
        ''' only the fields listed here.
        ''' </summary>
        Private Class ApplicationState
            Friend _start_page As String
            Friend _start_page_position As GalvaVik.Designer.CustomDataGrid.Position
            Friend _is_database_configured As Boolean
            Friend _across_pages As Boolean
            Friend _robots_path As String
            Friend _error_page As String
            Friend _database_type As String
            Friend _connection_string As String
            Friend _XLID_column As String
            Friend _security As AAAAAJ.dd
            Friend _properties As System.Collections.Hashtable
            Friend _is_dirty As Boolean
        End Class
    End Class

    Friend Enum BuildStatus
        None
        JustBuilt
        LayoutOnly
    End Enum

End Class
End Namespace
