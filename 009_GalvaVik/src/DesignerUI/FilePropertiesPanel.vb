' Stores the ExplorerTreeNode for a file and that file's path as separate fields, each Nothing
' until assigned.
Namespace DesignerUI
Partial Friend Class FilePropertiesPanel

#Region "Constructor and Destructor"


#End Region

#Region "Variables"
    Friend fileNode As ExplorerTreeNode
    Friend filePath As String

#End Region

#Region "Public Properties"


#End Region

#Region "Public Methods"


#End Region

#Region "Private Methods - General"


#End Region

End Class
End Namespace
