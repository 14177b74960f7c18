Namespace DesignerUI
	Partial Friend Class AAK
		Inherits Ak

#Region "Member Variables and Properties"

		Friend components As System.ComponentModel.IContainer
		Friend WithEvents OrderedFieldSelector1 As [As]

		Friend WithEvents gbxSearchData As AAAAAAT
		Friend WithEvents cmbOperator As ComboBox
		Friend WithEvents lblOperator As Label
		Friend WithEvents cbxCaseSensitive As CheckBox
		'Search Page
		Friend WithEvents lblConsumers As Label
		Friend WithEvents lbxConsumers As ListBox
		Friend WithEvents gbxEventNotification As AAAAAAT

#End Region

	End Class
End Namespace
