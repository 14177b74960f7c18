' Writes generated text to disk only when it is needed. The shared write1 compares the new text
' with the file on disk, asks the page utilities whether writing is allowed, and records any
' refused path in DeploymentTools.ReadOnlyFiles. Files it writes, and existing files whose text is
' unchanged, are added to the project. SaveTextToFile does a similar compare-then-write for one
' path and reports any exception through ErrInfo, while the constructors open a StreamWriter on a
' path.
#Region "Imports statements"

Imports System
Imports System.IO
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI
#End Region

''' <summary>
''' A FileWriter is a file StreamWriter that has 
''' exclusive read-write access to a file. 
''' </summary>
Friend Class FileWriter
    Inherits StreamWriter
  '  
  '  ************************    Local fields    ************************
  '  
  'Private variables
  Private m_fileToWrite As String


  '   ******************************
  '   *****    Constructors     ****
  '   ******************************

  Sub New(ByVal filepath As String)
    ' Passing False for append opens the file for overwriting, so any existing content is
    ' replaced.
    MyBase.New(filepath, False)
    Me.m_fileToWrite = filepath
  End Sub

  Sub New(ByVal filepath As String, ByVal append As Boolean)
    MyBase.New(filepath, append)
  End Sub


  ''' <summary>
  ''' Returns True only when the file was actually written; False means the text was unchanged or
  ''' writing was refused.
  ''' </summary>
  Friend Shared Function write1(ByVal strPath As String, ByVal strData As String, _
          Optional ByVal regenerateAll As Boolean = False) As Boolean
    Dim exists As Boolean = File.Exists(strPath)
    ' Setting regenerateAll skips the comparison, so the file is rewritten even when its text is
    ' identical.
    If (Not regenerateAll) AndAlso (exists) Then
      Dim strOld As String = CommonUtils.ReadTextFile(strPath)
      ' The comparison is ordinal, so a difference in case or line endings alone still counts as a
      ' change.
      If String.CompareOrdinal(strOld, strData) <> 0 Then
        If Not PageBuilder.PageUtils.IsWriteAllowed(strPath, False, False, "saved", False) Then
          ' The refusal is recorded here instead of thrown, and the call reports False.
          DeploymentTools.ReadOnlyFiles.Add(strPath)
          Return False
        End If
        SharedUtils.WriteTextFile(strPath, strData, False, True, "UTF8")
        DeploymentTools.AddFileToProject(strPath)
        Return True
      End If
      ' An unchanged file is still added to the project, but False tells the caller that nothing
      ' was written.
      DeploymentTools.AddFileToProject(strPath)
      Return False
    End If
    ' This is reached when the file does not exist yet or regenerateAll is set.
    If Not PageBuilder.PageUtils.IsWriteAllowed(strPath, False, False, "saved", False) Then
      DeploymentTools.ReadOnlyFiles.Add(strPath)
      Return False
    End If
    SharedUtils.WriteTextFile(strPath, strData, False, True, "UTF8")
    DeploymentTools.AddFileToProject(strPath)
    Return True

  End Function


  Friend Function SaveTextToFile(ByVal strData As String, ByVal FullPath As String, Optional ByRef ErrInfo As String = "") As Boolean
    Try


      'this is what is saved to the file now. if an exception is not thrown, then it was saved
      If PageBuilder.PageUtils.AreFileAndStringIdentical(FullPath, strData) = False Then
        If PageBuilder.PageUtils.IsWriteAllowed(FullPath, False, True, "saved", False) Then
          ' If text has changed, save file
          SharedUtils.WriteTextFile(FullPath, strData, False, True, "UTF8")
          Return True
        End If
      End If

    Catch e As System.Exception
      ' Any failure, including one while comparing, ends with False and the exception's message in
      ' ErrInfo.
      ErrInfo = e.Message
    End Try
    Return False
  End Function

End Class
