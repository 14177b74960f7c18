Namespace DesignerUI

    Partial Friend Class LayoutFilePropertiesControl
        Inherits System.Windows.Forms.UserControl

        Friend WithEvents usrLayoutFileHeader As AAAAAAT
        Friend WithEvents usrFilePageProperties As FilePropertiesControl
        Friend WithEvents usrComponentBindingFileHeader As AAAAAAT
        Friend WithEvents usrPagePropertiesGeneralLayoutFileComponentBindingFilePage As ComponentBindingFileControl
        Friend WithEvents usrGeneratedFilesHeader As AAAAAAT
        Friend WithEvents usrPagePropertiesGeneralLayoutFileGeneratedFilesPage As AAAAAR
        Friend components As System.ComponentModel.IContainer
        Friend WithEvents pnlLayoutFilePageArea As System.Windows.Forms.Panel

    End Class

End Namespace
