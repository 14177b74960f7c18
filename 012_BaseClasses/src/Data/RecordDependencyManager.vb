' Keeps a queue of dependencies between pairs of records. Each dependency is hooked to a save
' event of the independent record, so that when that record saves, the dependent record either
' receives a column value or is saved itself. The Create methods build a dependency, enable it at
' once (which attaches the event handler) and enqueue it. RemoveAllDependencies dequeues and
' disposes each one, and disposing detaches the handler. Until then, the handler stays attached
' and fires on every save of the independent record, which must implement ISavesData so that its
' SavingData and SavedData events give the before and after hooks.
Option Strict On
Option Explicit On

Imports System.ComponentModel

Namespace Data

    ''' <summary>
    ''' Owns the dependency objects and has no other state, so discarding it without calling
    ''' RemoveAllDependencies leaves the handlers attached to the records.
    ''' </summary>
    Public Class RecordDependencyManager

        Public Sub New()
        End Sub

        Private ReadOnly Property Dependencies() As Queue
            Get
                Return _Dependencies
            End Get
        End Property
        ''' <summary>
        ''' Starts with capacity zero and holds UpdateColumnValueDependency and
        ''' SaveOtherRecordFirstDependency objects, each seen here only as IDisposable.
        ''' </summary>
        Private _Dependencies As New Queue(0)

        ''' <summary>
        ''' Disposes dependencies in the order they were created, detaching each from its record's
        ''' save event, then trims the queue's capacity. Each item is dequeued before its Dispose
        ''' runs, so if a Dispose throws, that item is already out of the queue while the later ones
        ''' remain.
        ''' </summary>
        Public Sub RemoveAllDependencies()

            While Dependencies.Count > 0
                Dim dependency As IDisposable = CType(Dependencies.Dequeue, IDisposable)
                dependency.Dispose()
            End While
            Me.Dependencies.TrimToSize()
        End Sub

        ''' <summary>
        ''' Makes dependentRecord save whenever independentRecord saves: before it when
        ''' bActivateBeforeSave is True, after it otherwise.
        ''' </summary>
        Public Sub CreateSaveOtherRecordFirstDependency(ByVal dependentRecord As IRecord, ByVal independentRecord As IRecord, ByVal bActivateBeforeSave As Boolean)
            Dim dependency As New SaveOtherRecordFirstDependency(dependentRecord, independentRecord, bActivateBeforeSave, True)
            Me.Dependencies.Enqueue(dependency)
        End Sub

        ''' <summary>
        ''' Copies independentRecordColumn of independentRecord into dependentRecordColumn of
        ''' dependentRecord on each save of independentRecord; the dependency's constructor checks
        ''' the arguments and throws before anything is enqueued.
        ''' </summary>
        Public Sub CreateUpdateColumnValueDependency(ByVal dependentRecord As IRecord, ByVal dependentRecordColumn As BaseColumn, ByVal independentRecord As IRecord, ByVal independentRecordColumn As BaseColumn, ByVal bActivateBeforeSave As Boolean)
            Dim dependency As New UpdateColumnValueDependency(dependentRecord, dependentRecordColumn, independentRecord, independentRecordColumn, bActivateBeforeSave, True)
            Me.Dependencies.Enqueue(dependency)
        End Sub

        ''' <summary>
        ''' Splits a foreign key into one column-copy dependency per key column, after checking all
        ''' three arguments and the record type up front. For example, a key whose columns A and B
        ''' refer to parent columns X and Y enqueues two dependencies, copying X into A and Y into
        ''' B.
        ''' </summary>
        Public Sub CreateUpdateForeignKeyValueDependency(ByVal dependentRecord As IRecord, ByVal dependentRecordKey As ForeignKey, ByVal independentRecord As IRecord, ByVal bActivateBeforeSave As Boolean)
            If IsNothing(dependentRecord) Then
                Throw New ArgumentNullException("dependentRecord")
            End If

            If IsNothing(independentRecord) Then
                Throw New ArgumentNullException("independentRecord")
            End If

            If IsNothing(dependentRecordKey) Then
                Throw New ArgumentNullException("dependentRecordKey")
            End If

            If Not (TypeOf (independentRecord) Is ISavesData) Then
                Throw New ArgumentException("object must implement the BaseClasses.ISavesData interface", "independentRecord")
            End If

            ' The key must point at the independent record's table, since its parent columns are
            ' the ones read from that record.
            If Not TableDefinition.Equals(dependentRecordKey.PrimaryKeyTableDefinition, independentRecord.TableAccess.TableDefinition) Then
                Throw New ArgumentException("The foreign key's parent table is different than the independentRecord's table.", "dependentRecordKey")
            End If

            Dim dependentRecordColumn, independentRecordColumn As BaseColumn
            Dim dependentRecordKeyValue As KeyValue = dependentRecord.GetValue(dependentRecordKey)
            ' Each dependency is enqueued inside this loop, so if the constructor throws for a
            ' later column, the dependencies already made for earlier columns stay queued.
            For Each dependentRecordColumn In dependentRecordKey.Columns
                independentRecordColumn = dependentRecordKey.GetParentColumn(dependentRecordColumn)
                Me.CreateUpdateColumnValueDependency(dependentRecord, dependentRecordColumn, independentRecord, independentRecordColumn, bActivateBeforeSave)
            Next
        End Sub

        ' Copies the value of a column of the independent record into a column of the
        ' dependent record when the independent record is saved.
        Private NotInheritable Class UpdateColumnValueDependency
            Implements IDisposable

            ''' <summary>
            ''' Validates every argument before storing any, so a failed construction attaches no
            ''' handler. With bEnableImmediately the handler is attached at once; otherwise it waits
            ''' for SetEnabled(True).
            ''' </summary>
            Public Sub New(ByVal dependentRecord As IRecord, ByVal dependentRecordColumn As BaseColumn, ByVal independentRecord As IRecord, _
                          ByVal independentRecordColumn As BaseColumn, ByVal bActivateBeforeSave As Boolean, ByVal bEnableImmediately As Boolean)
                If IsNothing(dependentRecord) Then
                    Throw New ArgumentNullException("dependentRecord")
                End If

                If IsNothing(independentRecord) Then
                    Throw New ArgumentNullException("independentRecord")
                End If

                If IsNothing(dependentRecordColumn) Then
                    Throw New ArgumentNullException("dependentRecordColumn")
                End If

                If IsNothing(independentRecordColumn) Then
                    Throw New ArgumentNullException("independentRecordColumn")
                End If

                If Not (TypeOf (independentRecord) Is ISavesData) Then
                    Throw New ArgumentException("Object must implement the BaseClasses.ISavesData interface", "independentRecord")
                End If

                Me._DependentRecord = dependentRecord
                Me._DependentRecordColumn = dependentRecordColumn
                Me._IndependentRecord = independentRecord
                Me._IndependentRecordColumn = independentRecordColumn
                Me._IsActivateBeforeSave = bActivateBeforeSave
                If bEnableImmediately Then
                    Me.SetEnabled(True)
                End If
            End Sub

#Region " IsEnabled "

            ' Developer note: Possible abstract classing opportunity
            Public ReadOnly Property IsEnabled() As Boolean
                Get
                    Return Me._IsEnabled
                End Get
            End Property
            ''' <summary>
            ''' Tracks whether the handler is currently attached; it starts False so that the
            ''' constructor's SetEnabled(True) performs the attach.
            ''' </summary>
            Private _IsEnabled As Boolean = False

            Public Sub SetEnabled(ByVal b As Boolean)
                ' Ignoring a repeated state keeps AddHandler and RemoveHandler balanced: enabling
                ' twice attaches once, and disabling an already disabled dependency removes
                ' nothing.
                If b = Me.IsEnabled Then
                    Return
                End If

                Me._IsEnabled = b
                ' hook up the event listener
                Dim saveClass As ISavesData = CType(Me._IndependentRecord, ISavesData)
                ' The event used depends only on _IsActivateBeforeSave, which is set only in the
                ' constructor, so removal targets the same event the handler was added to.
                If b Then
                    If Me._IsActivateBeforeSave Then
                        AddHandler saveClass.SavingData, AddressOf Me.IndependentRecord_SavingRecord
                    Else
                        AddHandler saveClass.SavedData, AddressOf Me.IndependentRecord_SavedRecord
                    End If
                Else
                    If Me._IsActivateBeforeSave Then
                        RemoveHandler saveClass.SavingData, AddressOf Me.IndependentRecord_SavingRecord
                    Else
                        RemoveHandler saveClass.SavedData, AddressOf Me.IndependentRecord_SavedRecord
                    End If
                End If
            End Sub

            ' Developer note: Possible abstract classing opportunity
            Public Sub IndependentRecord_SavingRecord(ByVal sender As Object, ByVal e As CancelEventArgs)

                ' A save already cancelled by an earlier handler does not trigger the copy.
                If e.Cancel Then
                    Return
                End If
                OnActivate()
            End Sub

            ' Developer note: Possible abstract classing opportunity
            Public Sub IndependentRecord_SavedRecord(ByVal sender As Object, ByVal e As EventArgs)

                ' Runs after the independent record has saved, so the value copied is the column
                ' as it stands after the save.
                OnActivate()
            End Sub

            ' Developer note: Possible abstract classing opportunity
            Private Sub OnActivate()
                ' Guards against calls that arrive while the dependency is disabled.
                If Not Me.IsEnabled Then
                    ' Do not do anything if the Manager is disabled
                    Return
                End If

                ' Get record out of independentRecord and put into dependentRecord
                Dim cv As ColumnValue
                Dim dependentRecordColumn, independentRecordColumn As BaseColumn
                Dim dependentRecord, independentRecord As IRecord
                independentRecord = Me.IndependentRecord
                independentRecordColumn = Me.IndependentRecordColumn
                dependentRecord = Me.DependentRecord
                dependentRecordColumn = Me.DependentRecordColumn

                ' The ColumnValue read from the independent record is passed unchanged to SetValue
                ' on the dependent record; no conversion between the two columns happens here.
                cv = independentRecord.GetValue(independentRecordColumn)
                dependentRecord.SetValue(cv, dependentRecordColumn)
            End Sub

#End Region

#Region "Pseudo Class Members"

            Public ReadOnly Property DependentRecord() As IRecord
                Get
                    Return Me._DependentRecord
                End Get
            End Property
            Private _DependentRecord As IRecord

            Public ReadOnly Property DependentRecordColumn() As BaseColumn
                Get
                    Return Me._DependentRecordColumn
                End Get
            End Property
            Private _DependentRecordColumn As BaseColumn

            Public ReadOnly Property IndependentRecord() As IRecord
                Get
                    Return Me._IndependentRecord
                End Get
            End Property
            Private _IndependentRecord As IRecord

            Public ReadOnly Property IndependentRecordColumn() As BaseColumn
                Get
                    Return Me._IndependentRecordColumn
                End Get
            End Property
            Private _IndependentRecordColumn As BaseColumn

            Public ReadOnly Property IsActivateBeforeSave() As Boolean
                Get
                    Return Me._IsActivateBeforeSave
                End Get
            End Property
            Private _IsActivateBeforeSave As Boolean

#End Region

#Region " IDisposable implementation "

            ''' <summary>
            ''' Disposing only detaches the event handler and keeps the record references; a second
            ''' Dispose does nothing because SetEnabled ignores an unchanged state.
            ''' </summary>
            Public Sub Dispose() Implements IDisposable.Dispose
                Me.SetEnabled(False)
            End Sub

#End Region

        End Class

        ' Saves the dependent record when the independent record is saved.
        Private NotInheritable Class SaveOtherRecordFirstDependency
            Implements IDisposable

#Region "Constructor"

            ''' <summary>
            ''' Follows the same validation and enabling rules as the column-copy dependency,
            ''' without column arguments.
            ''' </summary>
            Public Sub New(ByVal dependentRecord As IRecord, ByVal independentRecord As IRecord, _
                           ByVal bActivateBeforeSave As Boolean, ByVal bEnableImmediately As Boolean)
                If IsNothing(dependentRecord) Then
                    Throw New ArgumentNullException("dependentRecord")
                End If

                If IsNothing(independentRecord) Then
                    Throw New ArgumentNullException("independentRecord")
                End If

                If Not (TypeOf (independentRecord) Is ISavesData) Then
                    Throw New ArgumentException("Object must implement the BaseClasses.ISavesData interface", "independentRecord")
                End If

                Me._DependentRecord = dependentRecord
                Me._IndependentRecord = independentRecord
                Me._IsActivateBeforeSave = bActivateBeforeSave
                If bEnableImmediately Then
                    Me.SetEnabled(True)
                End If
            End Sub

#End Region

#Region " IsEnabled "

            ' Developer note: Possible abstract classing opportunity
            Public ReadOnly Property IsEnabled() As Boolean
                Get
                    Return Me._IsEnabled
                End Get
            End Property
            Private _IsEnabled As Boolean = False

            ''' <summary>
            ''' Uses the same attach and detach logic as UpdateColumnValueDependency.SetEnabled,
            ''' including the guard against repeated calls.
            ''' </summary>
            Public Sub SetEnabled(ByVal b As Boolean)
                If b = Me.IsEnabled Then
                    Return
                End If

                Me._IsEnabled = b
                ' hook up the event listener
                Dim saveClass As ISavesData = CType(Me._IndependentRecord, ISavesData)
                If b Then
                    If Me._IsActivateBeforeSave Then
                        AddHandler saveClass.SavingData, AddressOf Me.IndependentRecord_SavingRecord
                    Else
                        AddHandler saveClass.SavedData, AddressOf Me.IndependentRecord_SavedRecord
                    End If
                Else
                    If Me._IsActivateBeforeSave Then
                        RemoveHandler saveClass.SavingData, AddressOf Me.IndependentRecord_SavingRecord
                    Else
                        RemoveHandler saveClass.SavedData, AddressOf Me.IndependentRecord_SavedRecord
                    End If
                End If
            End Sub

            ' Developer note: Possible abstract classing opportunity
            Public Sub IndependentRecord_SavingRecord(ByVal sender As Object, ByVal e As CancelEventArgs)

                ' When the save is already cancelled, the dependent record is not saved either.
                If e.Cancel Then
                    Return
                End If
                OnActivate()
            End Sub

            ' Developer note: Possible abstract classing opportunity
            Public Sub IndependentRecord_SavedRecord(ByVal sender As Object, ByVal e As EventArgs)

                OnActivate()
            End Sub

            ' Developer note: Possible abstract classing opportunity
            Private Sub OnActivate()
                If Not Me.IsEnabled Then
                    ' Do not do anything if the Manager is disabled
                    Return
                End If

                ' save the dependent record so its value is updated
                Dim dependentRecord As IRecord = Me.DependentRecord
                ' With the before-save event, this saves the dependent record ahead of the
                ' independent one; an exception from this Save propagates to the code raising the
                ' independent record's event.
                dependentRecord.Save()
            End Sub

#End Region

#Region "Pseudo Class Members"

            Public ReadOnly Property DependentRecord() As IRecord
                Get
                    Return Me._DependentRecord
                End Get
            End Property
            Private _DependentRecord As IRecord

            Public ReadOnly Property IndependentRecord() As IRecord
                Get
                    Return Me._IndependentRecord
                End Get
            End Property
            Private _IndependentRecord As IRecord

            Public ReadOnly Property IsActivateBeforeSave() As Boolean
                Get
                    Return Me._IsActivateBeforeSave
                End Get
            End Property
            Private _IsActivateBeforeSave As Boolean

#End Region

#Region " IDisposable implementation "

            ''' <summary>
            ''' Detaches the handler; the dependency keeps its record references.
            ''' </summary>
            Public Sub Dispose() Implements IDisposable.Dispose
                Me.SetEnabled(False)
            End Sub

#End Region

        End Class

    End Class
End Namespace
