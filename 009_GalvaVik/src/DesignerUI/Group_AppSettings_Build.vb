' Option Strict Off; adds two Boolean flags, both starting False, to Group_Base.
Option Strict Off

Imports System.Windows.Forms

Namespace DesignerUI
Public Class Group_AppSettings_Build

	Inherits Group_Base

	Friend _isLoaded As Boolean
	Friend _isUpdating As Boolean
End Class
End Namespace
