' Keeps shared flags and references for project details, page design state and a background design
' thread. Because every field is Shared, all callers see one copy, and an AutoResetEvent lets
' threads signal each other.
#Region "Namespaces"

Imports System
Imports System.Threading

Imports GalvaVik.Design
Imports GalvaVik.Designer

Imports TSWizards

#End Region

Namespace DesignerUI

	Friend Class AAAq
		Friend Delegate Sub DPC()

		''' <summary>
		''' An AutoResetEvent releases one waiting thread per Set, then resets itself.
		''' </summary>
		Friend Shared resetEvent As AutoResetEvent
		Friend Shared _dpc As Boolean
		''' <summary>
		''' Starts True, unlike the other flags, which default to False.
		''' </summary>
		Friend Shared _isFirstUpdateToken As Boolean = True
		Friend Shared _projectIsWorkgroup As Boolean
		Friend Shared _projectFileName As String
		Friend Shared _projectFilePath As String
		Friend Shared _projectIsBound As Boolean
		Friend Shared _startPageBuilt As Boolean = True
		Friend Shared _codeGenerator As GalvaVik.Designer.AAE
		Friend Shared _startPageDesignMode As GalvaVik.Designer.AAu.az
		Friend Shared _currentPageType As GalvaVik.Designer.AAu.ba
		Friend Shared _priorPageChanged As Boolean
		Friend Shared _designThreadPool As Threading.Thread
		Friend Shared _componentFactoryWait As Boolean
		Friend Shared _designThreadRunning As Boolean
		Friend Shared _componentFactoryInstance As GalvaVik.Designer.AAu

		Friend Shared _pauseThread As Boolean
		Friend Shared _pausedThreadState As ArrayList

	End Class

End Namespace
