' Holds state for a dialog that edits page security. The state covers a page pattern and a
' selected-only filter, the enabled flag, the role and default role strings, a page count, info
' and status texts, and flags for dirty, changed and closing.
Namespace DesignerUI
Friend Class dlgEditPagesSecurity

    Friend m_isDirty As Boolean
    Friend m_pattern As String
    Friend m_selectedOnly As Boolean
    Friend m_securityEnabled As Boolean
    Friend m_roles As String
    Friend m_defaultRoles As String
    Friend m_pageCount As Integer
    Friend m_isInitialized As Boolean
    Friend m_infoHeaderText As String
    Friend m_infoFooterText As String
    Friend m_inactiveText As String
    Friend m_unsecurableText As String
    Friend m_notConfiguredText As String
    Friend m_hasChanges As Boolean
    Friend m_isClosing As Boolean

End Class
End Namespace
