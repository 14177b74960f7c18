' Holds a site properties dialog's state: current and original property tables, page locations,
' option arrays, changed properties, its result, and dirty and loading flags.
Namespace DesignerUI
Friend Class dlgSiteProperties

    Friend m_propertyTable As GalvaVik.Designer.PropertyTable
    Friend m_originalPropertyTable As GalvaVik.Designer.PropertyTable
    Friend m_isDirty As Boolean
    ''' <summary>
    ''' Being Shared, one settings object serves every instance of the dialog.
    ''' </summary>
    Shared m_appInfoSettings As GalvaVik.Designer.AppInfoSettings
    Shared m_helper As UIHelper
    Friend m_pageLocations As System.Collections.ArrayList
    Friend m_result As System.Windows.Forms.DialogResult
    Friend m_selectorOptions As GalvaVik.Designer.Option()
    Friend m_recordPageOptions As GalvaVik.Designer.Option()
    Friend m_changedProperties As System.Collections.Hashtable
    Friend m_isLoading As Boolean
End Class
End Namespace
