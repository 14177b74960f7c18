' Wraps one worker thread for wizard steps. The constructor creates the thread pointing at
' LogProcess, Start names and launches it, and LogProcess calls the overridable Process that a
' subclass supplies. Status, AppWizard and WizardStep expose protected fields that subclasses
' fill.
Imports System

Namespace DesignerUI
    Friend Class BaseAppWizardThread : Inherits StatusDlgHolder
#Region "Type Declarations"

        Friend Delegate Sub DoneEventHandler(ByVal status As Boolean)

#End Region

#Region "Events"

        Friend Event Done As DoneEventHandler

#End Region

#Region "Member Variables"
        Private _workThread As Threading.Thread
        Private _Name As String
        Protected _Status As Boolean
        Protected _AppWizard As AppWizard
        Protected _WizardStep As BaseAppWizardStep

#End Region

#Region "Properties"
        Friend ReadOnly Property WorkThread() As Threading.Thread
            Get
                Return _workThread
            End Get
        End Property

        Friend Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property

        Friend ReadOnly Property State() As Threading.ThreadState
            Get
                ' Valid even before Start, because the thread object exists from construction;
                ' until then it reads Unstarted.
                Return _workThread.ThreadState
            End Get
        End Property
        Friend ReadOnly Property Status() As Boolean
            Get
                Return _Status
            End Get
        End Property

        Friend ReadOnly Property AppWizard() As AppWizard
            Get
                Return _AppWizard
            End Get
        End Property

        Friend ReadOnly Property WizardStep() As BaseAppWizardStep
            Get
                Return _WizardStep
            End Get
        End Property
#End Region

#Region "Constructors"

        Friend Sub New()
            ' The thread is bound to LogProcess here, so a subclass changes the work only by
            ' overriding Process.
            _workThread = New System.Threading.Thread(AddressOf Me.LogProcess)
        End Sub

#End Region

#Region "Thread Methods"

        ''' <summary>
        ''' Callable once per instance, because a Thread can be started only once and its Name can
        ''' be set only once.
        ''' </summary>
        Friend Overridable Sub Start()
            ' A thread's name can be set once: the subclass's name, else a numbered default.
            _workThread.Name = If(Name, "BaseAppWizardThread" & GalvaVik.Designer.CommonUtils.LogID(False))
            _workThread.Start()
        End Sub

        Protected Overridable Sub Process()
            ' The base has no work of its own, so a subclass that does not override Process fails
            ' on its worker thread with this exception.
            Throw New System.Exception("Invalid Call.")
        End Sub

        Protected Sub LogProcess()
            Process()
        End Sub

#End Region

    End Class
End Namespace
