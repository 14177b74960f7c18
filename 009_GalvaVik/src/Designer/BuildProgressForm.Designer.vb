Namespace Designer

    Partial Class BuildProgressForm
        Inherits System.Windows.Forms.Form

        Friend components As System.ComponentModel.IContainer

        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents lblProgressMessage As System.Windows.Forms.Label
        Friend WithEvents btnTestConfiguration As System.Windows.Forms.Button
        Friend WithEvents lblErrorMessage As System.Windows.Forms.Label
        Friend WithEvents btnErrorsOrWarnings As System.Windows.Forms.Button
        Friend WithEvents btnYes As System.Windows.Forms.Button
        Friend WithEvents lblTroubleshoot As System.Windows.Forms.Label
        Friend WithEvents gbxTroubleShoot As System.Windows.Forms.GroupBox
        Friend WithEvents btnClose As System.Windows.Forms.Button
        Friend WithEvents gbxErrorsOrWarnings As System.Windows.Forms.GroupBox
        Friend WithEvents lbHTMLLayoutText As System.Windows.Forms.Label
        Friend WithEvents lbASPXText As System.Windows.Forms.Label
        Friend WithEvents lbCodeFileText As System.Windows.Forms.Label
        Friend WithEvents lbStoreProcedureText As System.Windows.Forms.Label
        Friend WithEvents lbHTMLCount As System.Windows.Forms.Label
        Friend WithEvents lbASPXCount As System.Windows.Forms.Label
        Friend WithEvents lbCodeFileCount As System.Windows.Forms.Label
        Friend WithEvents lbStoreProcedureCount As System.Windows.Forms.Label
        Friend WithEvents cbAutoClose As System.Windows.Forms.CheckBox
        Friend WithEvents pbBuildSuccess As System.Windows.Forms.PictureBox
        Friend WithEvents lbSavedText As System.Windows.Forms.Label
        Friend WithEvents lbROIamount As System.Windows.Forms.Label
        Friend WithEvents lbROIamountText As System.Windows.Forms.Label
        Friend WithEvents lbROIhours As System.Windows.Forms.Label
        Friend WithEvents lbROIhoursText As System.Windows.Forms.Label
        Friend WithEvents lblFirstTimeRun As System.Windows.Forms.Label

    End Class

End Namespace
