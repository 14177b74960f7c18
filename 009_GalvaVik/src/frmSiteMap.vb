' Adds one private GalvaVik.Designer.PropertyTable field to the partial frmSiteMap class.
Partial Class frmSiteMap

    Private pt As GalvaVik.Designer.PropertyTable

End Class
