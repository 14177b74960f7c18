' Holds Friend fields for license details, a registration address, a shared single instance and
' two window-message constants; it has no methods.
#Region "namespaces"

Imports System.Windows.Forms

Imports DeployLX.Licensing.v4
Imports GalvaVik.Designer

#End Region

Namespace DesignerUI
	Friend Class AAAo

#Region "Member Variables/Properties"

		Friend _levelAccessButtonClicked As Boolean = False

		Friend Shared log_DesignerException As X
		Friend _licenseInfo As AAV.gt
		Friend _registrationEmailAddress As String
		Friend _existingTrialLicense As Boolean
		Friend Shared _singleInstance As AAAo

		''' <summary>
		''' Win32 system-command message number (0x0112); SC_CLOSE, 0xF060, is the close command it
		''' carries.
		''' </summary>
		Friend Const WM_SYSCOMMAND As Integer = 274
		Friend Const SC_CLOSE As Integer = 61536

#End Region
	End Class
End Namespace
