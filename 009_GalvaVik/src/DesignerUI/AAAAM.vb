' Shares references to the main, formula, query, detail and fields panels, an ID column header
' text, a table property object and a collapse index constant of 11.
Namespace DesignerUI
Friend Class AAAAM


    Friend Shared mainPanel As AAAAAU
    Friend Shared formulaTab As FormulaTabInDatabasesTab
    Friend Shared queryTab As AAAAAX
    Friend Shared detailPanel As AAAAAAN
    Friend Shared fieldsPanel As AAAAF
    ''' <summary>
    ''' This is a Shared String, not a Const, so it stays Nothing until assigned.
    ''' </summary>
    Friend Shared ID_COL_HEADER As String

#Region "Constants"

    Friend Const NEW_FIELDS_COLLAPSE_INDEX As Integer = 11

#End Region

    Friend Shared TableProperty As GalvaVik.DesignerUI.TableProperties.n

End Class

End Namespace
