''' <summary>
''' Holds a code string with the connection name given at construction, plus a
''' restore-old-definition flag that starts False and that callers set and read.
''' </summary>
Friend Class TableCode

  Sub New(ByVal code As String, ByVal conName As String)
    m_code = code
    m_conName = conName
  End Sub

  Friend Function getCode() As String
    Return m_code
  End Function

  Friend Function getConnectionName() As String
    Return m_conName
  End Function

  Friend Function isRestoreOldDef() As Boolean
    Return m_restoreOldDef
  End Function

  Friend Sub setRestoreOldDef(ByVal restore As Boolean)
    m_restoreOldDef = restore
  End Sub

  Private m_code As String = Nothing
  Private m_conName As String = Nothing
  Private m_restoreOldDef As Boolean = False
End Class
