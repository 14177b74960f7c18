' Counts how many instances of a partial group-box class have been constructed, keeping the tally
' in shared counters, and exposes a LineText property that reads and writes a label's text. Each
' increment helper takes a lock on the class's Type object, so all instances on all threads share
' one lock.
Imports System.ComponentModel.Design
Imports System.Drawing.Drawing2D
Imports System.Drawing.Design
Imports GalvaVik.Designer

Namespace DesignerUI

	Partial Friend Class ClippedGroupBox

		Private Shared _Constructed As Integer = 0
		Private Shared _Destructed As Integer = 0
		Private Shared _Finalized As Integer = 0

		Friend Shared ReadOnly Property Contructed() As Integer
			Get
				Return _Constructed
			End Get
		End Property

		Private Shared Sub IncrementConstructed()
			' The lock keeps the read-add-write from losing a count when several threads construct
			' instances at once.
			SyncLock GetType(ClippedGroupBox)
				_Constructed = _Constructed + 1
			End SyncLock
		End Sub

		Friend Shared ReadOnly Property Destructed() As Integer
			Get
				Return _Destructed
			End Get
		End Property

		Private Shared Sub IncrementDestructed()
			SyncLock GetType(ClippedGroupBox)
				_Destructed = _Destructed + 1
			End SyncLock
		End Sub

		Friend Shared ReadOnly Property Finalized() As Integer
			Get
				Return _Finalized
			End Get
		End Property

		Private Shared Sub IncrementFinalized()
			SyncLock GetType(ClippedGroupBox)
				_Finalized = _Finalized + 1
			End SyncLock
		End Sub

		Friend Sub New()
			MyBase.New()

			'This call is required by the Windows Form Designer.
			InitializeComponent()

			' The count is taken only after InitializeComponent returns, so a constructor that
			' throws during initialization is never counted.
			IncrementConstructed()

		End Sub

		Friend Property LineText() As String
			Get
				' The property keeps no copy of its own; the label's Text is the only storage.
				Return lblLineText.Text
			End Get
			Set(ByVal Value As String)
				lblLineText.Text = Value
			End Set
		End Property

	End Class

End Namespace
