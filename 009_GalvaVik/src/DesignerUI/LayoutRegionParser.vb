' Two nested holders tie parsed ASP.NET tags to layout data. RecordInTableRegions links a tag to
' its parent layout name, data layout and row section. The private AspNetRegion gives a tag a
' region name.
Option Strict On

Namespace DesignerUI
Friend Class LayoutRegionParser

#Region "Properties"

    Friend Class RecordInTableRegions
        Friend parentLayoutName As String
        Friend dataLayout As GalvaVik.Designer.DataLayout
        Friend rowSection As GalvaVik.Designer.RowSectionType
        Friend aspNetTag As Parser.Tag
    End Class
#End Region

#Region "Member Variables"
    Private Class AspNetRegion
        Friend regionName As String
        Friend aspNetTag As Parser.Tag
    End Class

#End Region

End Class
End Namespace
