' Keeps one unit of work per thread. It holds the open ADO.NET connections and database
' transactions, plus caches of records, lists and drill-down results, so that data access on that
' thread shares them until commit or rollback. Callers take the instance through
' GetOrCreateTransaction, which raises a reference count, and hand it back with Release. When the
' count reaches zero and no database transaction is still held, the instance is disposed and the
' thread slot is cleared. Commit runs WriteData handlers (repeated while cached records keep
' saving), then PreCommit handlers, then commits each transaction, then clears caches and
' connections and runs PostCommit handlers. Rollback mirrors this, and static ExecuteNonQuery and
' ExecuteReader add optional timing, tracing and event-log output around command execution.
#Region "Imports statements"

Imports System.Reflection
Imports BaseClasses.Error
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Configuration
Imports BaseClasses.Utils
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI

#End Region
  
Namespace Data.SqlProvider

''' <summary>
''' Dispose closes every held connection, disposes the held database transactions and detaches the
''' handlers of all six events. ReturnTransactionHelper calls it once the reference count has
''' dropped to zero.
''' </summary>
Public Class SqlTransaction
    Implements IDisposable

#Region "Public Events"
    ''' <summary>
    ''' Raised through a cancellable invocation list. If CancelEventArgs.Cancel is still set after
    ''' the handlers run, Commit returns before PreCommit, so no database transaction is committed
    ''' and the caches and connections stay as they were.
    ''' </summary>
    Public Event WriteData(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
    Public Event PreCommit(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event PostCommit(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Sub Commit()
        Me.Commit(System.EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The argument goes to PreCommit and OnCommit, while PostCommit always receives
    ''' EventArgs.Empty. The order matters: the records are written first, then PreCommit handlers
    ''' can still fail before any database commit, and clearing happens only after a successful
    ''' commit.
    ''' </summary>
    Public Sub Commit(ByVal e As System.EventArgs)
        Dim cea As New System.ComponentModel.CancelEventArgs
        Me.OnWriteData(cea)
        If cea.Cancel = True Then
            Exit Sub
        End If

        Me.OnPreCommit(e)
        Me.OnCommit(e)
        Me.OnPostCommit(System.EventArgs.Empty)
    End Sub


    ''' <summary>
    ''' Runs the WriteData handlers at least once and repeats them while a pass sets
    ''' IsReAutoSaveRequired and nobody cancelled. The flag is set when a cached record saves during
    ''' the pass, or when an unsaved auto-save record gets cached during it. Example: pass 1 saves
    ''' record A, whose SavedData event sets the flag; pass 2 runs, saves nothing new, leaves the
    ''' flag False, and the loop ends after two passes.
    ''' </summary>
    Protected Overridable Sub OnWriteData(ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            ' While this is True, CachedRecord_SavedRecord and OnRecordCached may request another
            ' pass. The Finally block resets it even when a handler throws, so saves made outside
            ' a commit never request passes.
            Me.IsWritingData = True

            Dim iTries As Integer = 0
            ' Prevent a runaway infinite loop... 
            Do While (iTries = 0 OrElse (Me.IsReAutoSaveRequired AndAlso (IsNothing(e) OrElse e.Cancel() = False)))
                iTries += 1
                ' On the 101st attempt the method returns without error and without clearing the
                ' flag. Commit then continues with PreCommit and the database commit as if writing
                ' had finished.
                If iTries > 100 Then
                    Exit Sub
                End If

                ' The flag is reset before the handlers run, so only saves that happen during this
                ' pass can ask for another one.
                Me.IsReAutoSaveRequired = False

                ' WriteDataEvent is the backing delegate of the WriteData event. The same
                ' CancelEventArgs is passed as the cancel state and as the event argument, so a
                ' handler's Cancel is seen by both the invoker and the loop condition.
                MiscUtils.InvokeCancellableDelegateInvocationList(WriteDataEvent, e, Me, e)
            Loop

        Catch Ex As System.Reflection.TargetInvocationException
            ' A handler failure that arrives wrapped in TargetInvocationException is logged and
            ' rethrown as its inner exception, so callers of Commit see the handler's own
            ' exception type.
            LogCommitError(Ex.InnerException, "OnWriteData")
            Throw Ex.InnerException
        Catch Ex As Exception
            LogCommitError(Ex, "OnWriteData")
            Throw Ex
        Finally
            Me.IsWritingData = False
        End Try
    End Sub

    ''' <summary>
    ''' The EventArgs is not used. Every held database transaction is committed in the order in
    ''' which it was created.
    ''' </summary>
    Protected Overridable Sub OnCommit(ByVal e As System.EventArgs)
        Me.OnCommitHelper()
    End Sub 'OnCommit

    ''' <summary>
    ''' A failing PreCommit handler is logged and wrapped. Because this runs before OnCommit, the
    ''' database transactions are still uncommitted and still held, and the caller can roll back.
    ''' </summary>
    Protected Overridable Sub OnPreCommit(ByVal e As System.EventArgs)
        Try
            MiscUtils.InvokeDelegateInvocationList(Me.PreCommitEvent, Me, e)
        Catch ex As Exception
            'LogCommitException
            LogCommitError(ex, "OnPreCommit")
            Throw New Exception("Error before committing transaction.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' ClearObjects runs before the PostCommit handlers, so those handlers see empty caches and no
    ''' held connections or transactions. If a handler throws, the database commit has already
    ''' succeeded even though the wrapping message says otherwise.
    ''' </summary>
    Protected Overridable Sub OnPostCommit(ByVal e As System.EventArgs)
        Try
            Me.ClearObjects()
            MiscUtils.InvokeDelegateInvocationList(Me.PostCommitEvent, Me, e)
        Catch ex As Exception
            'LogCommitException
            LogCommitError(ex, "OnPostCommit")
            Throw New Exception("Error committing transaction.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' True only while OnWriteData is running.
    ''' </summary>
    Private _IsWritingData As Boolean = False

    Private Property IsWritingData() As Boolean
        Get
            Return _IsWritingData
        End Get
        Set(ByVal Value As Boolean)
            _IsWritingData = Value
        End Set
    End Property

    ''' <summary>
    ''' Set during the WriteData phase by CachedRecord_SavedRecord or OnRecordCached, and read by
    ''' the loop condition in OnWriteData.
    ''' </summary>
    Private _IsReAutoSaveRequired As Boolean = False

    Private Property IsReAutoSaveRequired() As Boolean
        Get
            Return _IsReAutoSaveRequired
        End Get
        Set(ByVal Value As Boolean)
            _IsReAutoSaveRequired = Value
        End Set
    End Property

    ''' <summary>
    ''' OnRecordCached attaches this to the SavedData event of each cached record that implements
    ''' ISavesData, and OnRecordUnCached detaches it. Outside the WriteData phase it does nothing.
    ''' </summary>
    Public Sub CachedRecord_SavedRecord(ByVal sender As Object, ByVal e As System.EventArgs)
        'At this point, we know the write data events are firing, but more data was 
        'changed and the record was saved to the database after the last save.  
        'Given this, we need to re-save all the records again.  This will continue 
        'until all data is saved.

        If (Me.IsWritingData = True) Then
            Me.IsReAutoSaveRequired = True
        End If
    End Sub

#End Region


#Region "Rollback event handling"

    ''' <summary>
    ''' Raised through a cancellable invocation list. A Cancel that is still set afterwards makes
    ''' RollBack(e) return before any database transaction is rolled back.
    ''' </summary>
    Public Event PreRollback(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

    Public Event PostRollback(ByVal sender As Object, ByVal e As System.EventArgs)


    ''' <summary>
    ''' The WriteData and Released handlers are removed even when PreRollback cancelled the
    ''' rollback, because RollBack(e) only exits itself. PreCommit, PostCommit and the rollback
    ''' handlers stay attached.
    ''' </summary>
    Public Sub RollBack()
        Me.RollBack(System.EventArgs.Empty)
        Me.RemoveAllEventsAfterRollBack()
    End Sub

    ''' <summary>
    ''' The argument reaches OnRollBack, which ignores it, and PostRollback always receives
    ''' EventArgs.Empty. A cancel from PreRollback skips both the database rollback and the clearing
    ''' of caches and connections.
    ''' </summary>
    Public Sub RollBack(ByVal e As System.EventArgs)
        Dim cea As New System.ComponentModel.CancelEventArgs
        Me.OnPreRollback(cea)
        If cea.Cancel = True Then
            Exit Sub
        End If

        Me.OnRollBack(e)
        Me.OnRolledBack(System.EventArgs.Empty)
    End Sub

    ''**************************************************************************************
    '' Next section: Implementation of Rollback, PreRollback, PostRollback and Release
    ''**************************************************************************************

    Protected Overridable Sub OnPreRollback(ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            ' A handler exception is wrapped with a generic message and, unlike in the commit
            ' path, is not passed to LogCommitError.
            MiscUtils.InvokeCancellableDelegateInvocationList(Me.PreRollbackEvent, e, Me, e)
        Catch Ex As Exception
            Dim sMessage As String = "Error in SqlTransaction.OnRollingBack()"
            Throw New Exception(sMessage, Ex)
        End Try

    End Sub

    ''' <summary>
    ''' The EventArgs is not used. Each held database transaction is rolled back through
    ''' OnRollBackHelper.
    ''' </summary>
    Protected Overridable Sub OnRollBack(ByVal e As System.EventArgs)
        OnRollBackHelper()
    End Sub

    ''' <summary>
    ''' The order is the reverse of OnPostCommit: PostRollback handlers run before ClearObjects, so
    ''' they still see the caches and connections. If a handler throws, ClearObjects is skipped and
    ''' everything stays held.
    ''' </summary>
    Protected Overridable Sub OnRolledBack(ByVal e As System.EventArgs)
        Try
            MiscUtils.InvokeDelegateInvocationList(Me.PostRollbackEvent, Me, e)
            Me.ClearObjects()
        Catch Ex As Exception
            Dim sMessage As String = "Error in SqlTransaction.OnRolledBack()"
            Throw New Exception(sMessage, Ex)
        End Try
    End Sub

    ''' <summary>
    ''' Raised only by ReturnTransactionHelper, just before Dispose, when the reference count
    ''' reaches zero and no database transaction is held.
    ''' </summary>
    Public Event Released(ByVal sender As Object, ByVal e As System.EventArgs)

    Protected Overridable Sub OnReleased(ByVal e As System.EventArgs)
        MiscUtils.InvokeDelegateInvocationList(Me.ReleasedEvent, Me, e)
    End Sub

    ''' <summary>
    ''' Used by Dispose. It drops the handlers of all six events, while RemoveAllEventsAfterRollBack
    ''' drops only two.
    ''' </summary>
    Private Sub RemoveAllEventHandlers()
        Me.RemoveAllWriteDataEventHandlers()
        Me.RemoveAllPreCommitEventHandlers()
        Me.RemoveAllPostCommitEventHandlers()
        Me.RemoveAllPreRollbackEventHandlers()
        Me.RemoveAllPostRollbackEventHandlers()
        Me.RemoveAllReleasedEventHandlers()
    End Sub

    Private Sub RemoveAllEventsAfterRollBack()
        Me.RemoveAllWriteDataEventHandlers()
        Me.RemoveAllReleasedEventHandlers()
    End Sub

    Private Sub RemoveAllWriteDataEventHandlers()
        ' Removing a delegate's whole invocation list from itself gives Nothing, so this empties
        ' the event. When the field is already Nothing, RemoveAll returns Nothing as well.
        Dim d As [Delegate] = [Delegate].RemoveAll(Me.WriteDataEvent, Me.WriteDataEvent)
        Me.WriteDataEvent = d
    End Sub

    Private Sub RemoveAllPreCommitEventHandlers()
        Dim d As [Delegate] = [Delegate].RemoveAll(Me.PreCommitEvent, Me.PreCommitEvent)
        Me.PreCommitEvent = d
    End Sub

    Private Sub RemoveAllPostCommitEventHandlers()
        Dim d As [Delegate] = [Delegate].RemoveAll(Me.PostCommitEvent, Me.PostCommitEvent)
        Me.PostCommitEvent = d
    End Sub

    Private Sub RemoveAllPreRollbackEventHandlers()
        Dim d As [Delegate] = [Delegate].RemoveAll(Me.PreRollbackEvent, Me.PreRollbackEvent)
        Me.PreRollbackEvent = d
    End Sub

    Private Sub RemoveAllPostRollbackEventHandlers()
        Dim d As [Delegate] = [Delegate].RemoveAll(Me.PostRollbackEvent, Me.PostRollbackEvent)
        Me.PostRollbackEvent = d
    End Sub

    Private Sub RemoveAllReleasedEventHandlers()
        Dim d As [Delegate] = [Delegate].RemoveAll(Me.ReleasedEvent, Me.ReleasedEvent)
        Me.ReleasedEvent = d
    End Sub
#End Region

    ''' <summary>
    ''' Clears caches, closes connections and disposes the held transactions without committing or
    ''' rolling them back, then detaches all handlers. The thread slot is left alone here;
    ''' ReturnTransactionHelper clears it. A second call finds the collections empty and does
    ''' nothing more.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Me.ClearObjects()
        Me.RemoveAllEventHandlers()
    End Sub

    Public Const DB_COMMIT As Integer = 1
    Public Const DB_ROLLBACK As Integer = 2

    'Record cache
    Protected ReadOnly Property RecordCache() As Hashtable
        Get
            Return _RecordCache
        End Get
    End Property
    ''' <summary>
    ''' Maps a RecordCacheHashKey to the single ICacheableRecord instance that represents that row
    ''' in this transaction. It is created in the constructor and emptied by ClearObjects.
    ''' </summary>
    Private _RecordCache As Hashtable

    Private _NameStringTable As Hashtable

    ''' <summary>
    ''' Created empty on first read. It maps a connection name to a DatabaseConnection and is
    ''' consulted by GetADOConnectionByName only when the configuration yields no connection string
    ''' for the name. Assigning Nothing means the next read creates a new empty table.
    ''' </summary>
    Public Property NameStringTable As Hashtable
        Get
            If _NameStringTable Is Nothing Then
                _NameStringTable = New Hashtable
            End If
            Return _NameStringTable
        End Get
        Set(value As Hashtable)
            If _NameStringTable Is Nothing Then
                _NameStringTable = New Hashtable
            End If
            _NameStringTable = value
        End Set
    End Property

    'List cache
    Protected ReadOnly Property ListCache() As Hashtable
        Get
            Return _ListCache
        End Get
    End Property
    ''' <summary>
    ''' Maps a string key built by GetListCacheHashKey to a Pair of list data.
    ''' </summary>
    Private _ListCache As Hashtable

    'Drill-down cache
    Protected ReadOnly Property DrillDownCache() As Hashtable
        Get
            Return _DrillDownCache
        End Get
    End Property
    ''' <summary>
    ''' Maps caller-built string keys to Pair data for drill-down results. It is emptied by
    ''' ClearObjects or ClearCachedDrillDowns.
    ''' </summary>
    Private _DrillDownCache As Hashtable

    ''' <summary>
    ''' Set once, when SqlTransactionPool creates the instance, to the creating thread's Name. That
    ''' Name is Nothing for a thread that was never named.
    ''' </summary>
    Public Property ThreadId() As String
        Get
            Return _ThreadId
        End Get
        Set(ByVal Value As String)
            _ThreadId = Value
        End Set
    End Property
    Private _ThreadId As String

    ''' <summary>
    ''' Raised by each GetOrCreateTransaction and lowered by each Release(False). Release(True) sets
    ''' it to zero.
    ''' </summary>
    Public Property ReferenceCount() As Int32
        Get
            Return _ReferenceCount
        End Get
        Set(ByVal Value As Int32)
            _ReferenceCount = Value
        End Set
    End Property
    Private _ReferenceCount As Int32 = 0

    ''' <summary>
    ''' Overwritten by every GetOrCreateTransaction(invokingClass), so it holds the most recent
    ''' caller's label.
    ''' </summary>
    Public Property LastInvoke() As String
        Get
            Return _LastInvoke
        End Get
        Set(ByVal Value As String)
            _LastInvoke = Value
        End Set
    End Property
    Private _LastInvoke As String = Nothing

    'Collection of simple data types - open connections
    Private ReadOnly Property ConnectionObjects() As ArrayList
        Get
            Return _ConnectionObjects
        End Get
    End Property
    ''' <summary>
    ''' Holds only connections that GetADOConnectionByName opened successfully. ClearObjects closes
    ''' and forgets them all.
    ''' </summary>
    Private _ConnectionObjects As New ArrayList()

    'Collection of simple data types - open transactions
    Private ReadOnly Property TransactionObjects() As ArrayList
        Get
            Return _TransactionObjects
        End Get
    End Property
    ''' <summary>
    ''' Filled by GetADOTransaction. OnCommitHelper and OnRollBackHelper walk it in insertion order,
    ''' and while it is non-empty the final Release throws instead of disposing.
    ''' </summary>
    Private _TransactionObjects As New ArrayList()


    Private _RecordDependencyManager As RecordDependencyManager
    ''' <summary>
    ''' Created on first request. ClearObjects removes its dependencies but keeps the instance.
    ''' </summary>
    Public Function GetRecordDependencyManager() As RecordDependencyManager
        If (IsNothing(_RecordDependencyManager)) Then
            _RecordDependencyManager = New RecordDependencyManager()
        End If

        Return _RecordDependencyManager
    End Function

    ''' <summary>
    ''' Writes a warning to the application event log only when the LogCommitExceptions setting is
    ''' exactly "all" and an exception is given. The text always names Commit, even when called from
    ''' OnWriteData or the other commit steps.
    ''' </summary>
    Public Shared Sub LogCommitError(e As Exception, msg As String)
        Dim sMessage As String
        sMessage = ApplicationSettings.Current.GetAppSetting(ApplicationSettings.ConfigurationKey.LogCommitExceptions)
        If sMessage = "all" Then
            If Not IsNothing(e) Then
                Dim msgnew As String = String.Format("Error in SqlTransaction.Commit(). Commit failed.{0}{0}Exception details:{0}{1}{0}{2}", Environment.NewLine, IIf(Not IsNothing(msg), msg, ""), e.ToString())
                MiscUtils.LogApplicationEvent(msgnew, EventLogEntryType.Warning, False)
            End If
        End If
    End Sub

    Public Shared Sub LogCommitError(e As Exception)
        LogCommitError(e, "")
    End Sub

#Region " Function names defined in the classMetadata.txt file "

    Public Sub New()
        _RecordCache = New Hashtable()
        _ListCache = New Hashtable()
        _DrillDownCache = New Hashtable()
    End Sub

    ''' <summary>
    ''' Commits in list order. If the commit of the second of three transactions throws, the first
    ''' stays committed and RollBack() then runs over all three; the completed one raises the
    ''' ignored "has completed" error. The caller then receives the exception converted for the
    ''' connection's adapter type.
    ''' </summary>
    Private Sub OnCommitHelper()
        ' Loop through transactions and commit the current one
        Dim Enumerator As IEnumerator = Me.TransactionObjects.GetEnumerator()
        Dim item As IDbTransaction = Nothing

        Try
            While Enumerator.MoveNext
                item = DirectCast(Enumerator.Current, IDbTransaction)

                item.Commit()
            End While
        Catch ex As Exception
            ' We need to rollback everything since the commit has failed
            Dim ex2 As Exception = ex

            ' This goes through the full public rollback, including the PreRollback and
            ' PostRollback handlers, ClearObjects, and removal of the WriteData and Released
            ' handlers. A handler cancelling PreRollback leaves the transactions held.
            Me.RollBack()
            LogCommitError(ex2)

            Dim adapterType As AdapterMetaData.SQLAdapterType = AdapterMetaData.ToAdapterType(item.Connection)
            Dim ex1 As System.Exception = RDbAdapterUtils.ConvertDBException(If(Not IsNothing(item), item.Connection, Nothing), ex2, "Unable to commit transaction. ", adapterType)
            Throw ex1
        End Try
    End Sub

    ''' <summary>
    ''' Each transaction is rolled back in its own Try. Two provider errors that mean there is
    ''' nothing left to roll back are ignored, matched by their exact message text. Any other error
    ''' stops the loop, so later transactions in the list are not rolled back, and is rethrown
    ''' wrapped.
    ''' </summary>
    Private Sub OnRollBackHelper()

        ' Loop through transactions and rollback the current one
        Dim Enumerator As IEnumerator = Me.TransactionObjects.GetEnumerator()
        Dim item As IDbTransaction

        Try
            While Enumerator.MoveNext
                item = DirectCast(Enumerator.Current, IDbTransaction)
                Try
                    item.Rollback()
                Catch ioe As System.InvalidOperationException
                    ' This exception is thrown when we have already committed or rolled back this transaction
                    ' Ignore it here
                    If ioe.Message = "This SqlTransaction has completed; it is no longer usable." Then
                    Else
                        Throw ioe ' This is some other error, throw the exception
                    End If
                Catch se As System.Data.SqlClient.SqlException
                    ' This exception is thrown if we are using a SqlClient...Transaction and we did not BEGING TRACTION
                    ' Ignore it for now here
                    If se.Message = "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION." Then
                    Else
                        Throw se ' This is some other error, throw the exception
                    End If
                End Try

            End While
        Catch Ex As Exception
            Dim sMessage As String = "Error in SqlTransaction.Rollback()"
            Throw New Exception(sMessage, Ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the first held connection whose string matches according to
    ''' SqlProvider.CompareConnectionStrings, or Nothing. It never opens a new connection.
    ''' </summary>
    Public Function GetADOConnection(ByVal connectionString As String) As IDbConnection
        Dim o As Object
        Dim enumerator As IEnumerator = Me.ConnectionObjects.GetEnumerator()
        While enumerator.MoveNext()
            o = enumerator.Current
            If SqlProvider.CompareConnectionStrings(DirectCast(o, IDbConnection).ConnectionString, connectionString) Then
                Return DirectCast(o, IDbConnection)
            End If
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' Resolves the name through the configuration first and, if that gives no string, through
    ''' NameStringTable. It then reuses a held connection with a matching string, or else creates,
    ''' opens and stores a new one. Example: a name that is not configured but is registered in the
    ''' table uses that entry's TypeOfConnection and string.
    ''' </summary>
    Public Function GetADOConnectionByName(ByVal connectionName As String) As IDbConnection
        Dim defaultConnection As Boolean = True
        Dim connectionString As String = SqlProvider.GetConnectionString(connectionName)
        If String.IsNullOrEmpty(connectionString) Then
            defaultConnection = False
            If NameStringTable.ContainsKey(connectionName) Then
                connectionString = DirectCast(_NameStringTable.Item(connectionName), DatabaseConnection).ConnectionString
            End If
        End If

        Dim o As IDbConnection = Nothing
        Dim enumerator As IEnumerator = Me.ConnectionObjects.GetEnumerator()
        While enumerator.MoveNext()
            o = DirectCast(enumerator.Current, IDbConnection)
            If SqlProvider.CompareConnectionStrings(DirectCast(o, IDbConnection).ConnectionString, connectionString) Then
                Return DirectCast(o, IDbConnection)
            End If
        End While

        Try
            ' _NameStringTable is not Nothing here, because defaultConnection is False only after
            ' the NameStringTable getter has run earlier in this method and created the table.
            If (Not defaultConnection AndAlso _NameStringTable.ContainsKey(connectionName)) Then
                o = SqlProvider.GetConnection(DirectCast(_NameStringTable.Item(connectionName), DatabaseConnection).TypeOfConnection, DirectCast(_NameStringTable.Item(connectionName), DatabaseConnection).ConnectionString)
            Else
                o = SqlProvider.GetConnectionByName(connectionName)
            End If
            ' The connection is opened before it is added, so a connection that fails to open is
            ' never held or later closed by ClearObjects.
            DirectCast(o, IDbConnection).Open()
            Me.ConnectionObjects.Add(DirectCast(o, IDbConnection))
        Catch ex As Exception
            ' o is still Nothing when creating the connection object failed. Names containing
            ' ".sdf" get an installation hint added to the message, or replacing it for a
            ' NullReferenceException.
            If o Is Nothing Then
                Dim sConnectionFailedException As String = ex.Message
                If (connectionName.Contains(".sdf")) Then
                    If (ex.GetType() Is GetType(NullReferenceException)) Then
                        sConnectionFailedException = "Make sure Microsoft SQL CE is installed."
                    Else
                        sConnectionFailedException = ex.Message + "  Make sure Microsoft SQL CE is installed."
                    End If
                End If
                Throw New Exception(sConnectionFailedException)
            End If
            ' Once a connection object exists, the open failure is converted according to that
            ' connection's adapter type.
            Dim sAdapterType As AdapterMetaData.SQLAdapterType = AdapterMetaData.ToAdapterType(o)
            Dim ex1 As System.Exception = RDbAdapterUtils.ConvertDBException(DirectCast(o, IDbConnection), ex, "Unable to connect to database. ", sAdapterType)
            Throw ex1
        End Try
        Return o
    End Function

    ' Use this function to get something to put into syncCheck
    ' context inside RDBIO classes.
    ' The "createIfNoneExists" parameter should be set to "true" when you are ready
    ' to write data AND you will not reject the transaction by rolling back.
    ' In other cases, you can pass in false as the value of that parameter.
    ' Passing in false is useful when you are reading data and can't afford to
    ' acquire a write lock on the object since it might hurt concurrency.

    Public Function GetADOTransaction(ByVal connObject As IDbConnection, ByVal createIfNoneExists As Boolean) As IDbTransaction
        ' A held transaction is reused when its connection string equals connObject's exactly, by
        ' ordinal comparison rather than CompareConnectionStrings. Transactions whose Connection
        ' is Nothing are skipped.
        If (IsNothing(connObject)) Then
            Throw New ArgumentNullException("connObject")
        End If

        Dim itransaction As IDbTransaction

        Dim thisTransactionEnumerator As IEnumerator = Me.TransactionObjects.GetEnumerator()
        While thisTransactionEnumerator.MoveNext()
            itransaction = DirectCast(thisTransactionEnumerator.Current, IDbTransaction)
            If IsNothing(itransaction.Connection) Then
                ' Transaction is already aborted do nothing
            Else
                If String.Equals(itransaction.Connection.ConnectionString, connObject.ConnectionString) Then
                    Return itransaction
                End If
            End If
        End While

        If Not createIfNoneExists Then
            ' none exists and we do not want to create one
            Return Nothing
        End If

        ' None exists, create a new one.
        Try
            ' An OracleClient connection starts its transaction with the provider's default
            ' isolation level; every other connection asks for ReadCommitted.
            If (TypeOf connObject Is System.Data.OracleClient.OracleConnection) Then
                itransaction = connObject.BeginTransaction()
            Else
                itransaction = connObject.BeginTransaction(IsolationLevel.ReadCommitted)
            End If
            ' Storing the transaction is what makes Commit, RollBack and the final Release account
            ' for it.
            Me.TransactionObjects.Add(itransaction)
        Catch ex As Exception
            Const sMessage As String = "Error in SqlTransaction.GetADOTransaction()"
            Throw New Exception(sMessage, ex)
        End Try
        Return itransaction
    End Function

    <Obsolete("This method will be removed from future versions. Use the GetOrCreateTransaction method instead.")>
    Public Shared Function GetTransactionObject(ByVal invokingClass As String) As SqlTransaction
        ' Forwards to GetOrCreateTransaction, so it also raises ReferenceCount and needs a
        ' matching Release.
        Return GetOrCreateTransaction(invokingClass)
    End Function

    <Obsolete("This method will be removed from future versions. Use the GetOrCreateTransaction method instead.")>
    Public Shared Function GetTransactionObject() As SqlTransaction
        Return GetOrCreateTransaction()					' shallow call
    End Function

    Public Shared Function GetOrCreateTransaction(ByVal invokingClass As String) As SqlTransaction
        Dim sqltx As SqlTransaction

        ' The count is raised before LastInvoke is recorded.
        sqltx = GetOrCreateTransaction()
        sqltx.LastInvoke = invokingClass

        Return sqltx
    End Function


    ''' <summary>
    ''' Every call raises ReferenceCount and must be paired with one Release. Example: two calls
    ''' give a count of 2; the first Release lowers it to 1 and nothing happens; the second lowers
    ''' it to 0 and triggers disposal.
    ''' </summary>
    Public Shared Function GetOrCreateTransaction() As SqlTransaction
        Dim sqltx As SqlTransaction
        sqltx = SqlTransactionPool.GetOrCreateTransaction()

        sqltx.ReferenceCount += 1

        Return sqltx
    End Function

    ''' <summary>
    ''' Returns the calling thread's instance or Nothing and leaves ReferenceCount unchanged. A
    ''' Release made for this result would use up a count taken by another caller.
    ''' </summary>
    Public Shared Function GetExistingTransaction() As SqlTransaction
        Dim sqltx As SqlTransaction
        sqltx = SqlTransactionPool.ThreadInstance

        Return sqltx
    End Function

    <Obsolete("This method will be removed from future versions. Use the ReturnTransaction method instead.")>
    Public Shared Sub ReturnTransactionObject(ByVal transactionObject As SqlTransaction, ByVal killTransaction As Boolean)
        ' A Nothing argument is ignored. Anything else goes through Release and the same counting
        ' rules.
        If Not (IsNothing(transactionObject)) Then
            transactionObject.Release(killTransaction)
        End If
    End Sub

    <Obsolete("This method will be removed from future versions. Use the Release method instead.")>
    Public Shared Sub ReturnTransaction(ByVal transactionObject As SqlTransaction, ByVal killTransaction As Boolean)
        ReturnTransactionHelper(transactionObject, killTransaction)
    End Sub

    ''' <summary>
    ''' Example: a count of 1 with kill False drops to 0 and, if no transaction is held, raises
    ''' Released, disposes and clears the slot. A count of 3 with kill True goes straight to 0. A
    ''' count of 0 with kill False throws. When transactions are still held, the count stays lowered
    ''' before the throw, so only Release(True) can retry.
    ''' </summary>
    Private Shared Sub ReturnTransactionHelper(ByVal transactionObject As SqlTransaction, ByVal killTransaction As Boolean)
        If transactionObject Is Nothing Then
            Exit Sub
        End If
        If (killTransaction = False) AndAlso (transactionObject.ReferenceCount < 1) Then
            Throw New InvalidOperationException("The transaction has already been completely released.")
        End If
        If killTransaction Then
            transactionObject.ReferenceCount = 0
        Else
            transactionObject.ReferenceCount -= 1
        End If
        If transactionObject.ReferenceCount <= 0 Then
            If transactionObject.TransactionObjects.Count > 0 Then
                Throw New InvalidOperationException("The transaction contains open ADO transaction(s) and must be committed or rolled back.")
            Else
                transactionObject.OnReleased(EventArgs.Empty)
                transactionObject.Dispose()
                ' This clears the calling thread's slot, so the next GetOrCreateTransaction on
                ' this thread builds a new instance.
                SqlTransactionPool.ThreadInstance = Nothing
            End If
        End If
    End Sub

    Public Sub Release(ByVal bKillTransaction As Boolean)
        ReturnTransactionHelper(Me, bKillTransaction)
    End Sub

    Public Sub Release()
        Release(False)
    End Sub

#End Region

#Region " ClassCode "

    ''' <summary>
    ''' Called after commit, after rollback and from Dispose. It removes record dependencies,
    ''' detaches SavedData handlers from cached records, empties the three caches, closes held
    ''' connections and disposes held transactions, leaving the instance reusable.
    ''' </summary>
    Private Sub ClearObjects()
        If Not IsNothing(_RecordDependencyManager) Then
            _RecordDependencyManager.RemoveAllDependencies()
        End If

        ' Each record is unhooked before the cache is emptied, so a discarded record that saves
        ' later no longer reaches CachedRecord_SavedRecord on this instance.
        For Each cachedRec As Object In Me.RecordCache.Values
            Me.OnRecordUnCached(DirectCast(cachedRec, ICacheableRecord))
        Next
        Me.RecordCache.Clear()

        Me.ListCache.Clear()

        Me.DrillDownCache.Clear()

        Dim connectionObject As Object
        Dim connectionEnumerator As IEnumerator = ConnectionObjects.GetEnumerator()
        While connectionEnumerator.MoveNext()
            connectionObject = connectionEnumerator.Current()
            DirectCast(connectionObject, IDbConnection).Close()
        End While
        ConnectionObjects.Clear()

        Dim transactionObject As Object
        Dim transactionEnumerator As IEnumerator = TransactionObjects.GetEnumerator()
        While transactionEnumerator.MoveNext()
            transactionObject = transactionEnumerator.Current()
            DirectCast(transactionObject, IDbTransaction).Dispose()
        End While
        TransactionObjects.Clear()
    End Sub

    ''' <summary>
    ''' The True argument of Obsolete makes any call a compile error, and the body returns Nothing.
    ''' </summary>
    <Obsolete("This member is no longer supported and will be removed from future versions.", True)>
    Public Shared Function GetStats() As ArrayList

        Return Nothing
    End Function

#End Region

#Region " RecordCache "

    'Record caching functionality in the SqlTransaction

#Region "Functions"

    ''' <summary>
    ''' Returns True when the record is newly cached or replaced, or when caching does not apply
    ''' because the table has no primary key or both ids are Nothing. If the same object is already
    ''' cached, it returns bReplaceExistingObject without changing anything. A failure is logged and
    ''' returns False unless bThrowOnError asks for a throw.
    ''' </summary>
    Public Function CacheRecord(ByVal rec As ICacheableRecord, ByVal bReplaceExistingObject As Boolean, ByVal bThrowOnError As Boolean, ByVal table As BaseTable) As Boolean
        Try


            If IsNothing(rec) Then
                Throw New ArgumentNullException("rec")
            End If

            'If record has no primary key, don't cache it.
            If (table.TableDefinition.IsHasPrimaryKey = False) Then
                Return True
            End If

            ' The cache key comes from the record itself, and only the RecordId and VirtualId
            ' parts decide whether the record is cacheable.
            Dim key As RecordCacheHashKey = rec.GetCacheHashKey()

            'If the record has no id at all, don't cache it.
            If Not (IsNothing(key.RecordId) And IsNothing(key.VirtualId)) Then
                'Make sure we cache this rec object only once.

                Dim testRec As ICacheableRecord = DirectCast(Me.RecordCache(key), ICacheableRecord)
                ' A different object under the same key means the row was loaded twice in this
                ' transaction.
                If Not (IsNothing(testRec)) Then
                    If rec Is testRec Then
                        Return bReplaceExistingObject
                    Else
                        ' On replacement the old object leaves the cache, loses its SavedData hook
                        ' and has its transaction handlers unregistered before the new one is
                        ' added below.
                        If bReplaceExistingObject Then
                            Dim ie As ICacheableRecord = testRec
                            Me.RecordCache.Remove(key)
                            Me.OnRecordUnCached(ie)

                            ie.UnregisterTransactionEventHandlers(Me)
                        Else
                            ' Without replacement the cached object wins. It is refreshed from the
                            ' incoming one only when it is invalid and the incoming one is valid,
                            ' and the caller gets False because its instance was not cached.
                            If (testRec.IsValid = False) AndAlso (rec.IsValid = True) Then
                                'Copy the contents of the incoming (newly loaded) rec to the exisiting rec
                                testRec.RecordValue = rec.RecordValue
                                testRec.ValuesChanged = rec.ValuesChanged
                                testRec.IsSaved = rec.IsSaved
                                testRec.IsExistsInDatabase = rec.IsExistsInDatabase
                                testRec.IsValid = rec.IsValid
                            End If

                            Return False
                        End If
                    End If
                End If

                ' Handlers are registered before the record is added, and OnRecordCached may then
                ' ask for another WriteData pass.
                rec.RegisterTransactionEventHandlers(Me)
                Me.RecordCache.Add(key, rec)
                Me.OnRecordCached(rec)
            End If

            Return True
        Catch Ex As Exception
            ' The failure is always logged as a warning. It is rethrown only when bThrowOnError is
            ' True; otherwise the method falls through to return False.
            Ex = New Exception("Unable to update the transaction record cache.", Ex)

            Dim sMessage As String = BaseClasses.Utils.StringUtils.InvariantFormat("Error in {0}.CacheRecord(IRecord, {1}, {2})", _
                Me.GetType().ToString(), bReplaceExistingObject, bThrowOnError) _
                & Environment.NewLine & Ex.ToString()

            MiscUtils.LogApplicationEvent(sMessage, EventLogEntryType.Warning, False)

            If bThrowOnError Then
                Throw Ex
            End If
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Subscribes CachedRecord_SavedRecord, so a later save of this record during WriteData asks
    ''' for another pass. OnRecordUnCached must remove it with the same handler address.
    ''' </summary>
    Private Sub OnRecordCached(ByVal rec As ICacheableRecord)

        If (Me.IsWritingData = True) AndAlso (rec.IsAutoSaveEnabled = True) AndAlso (rec.IsSaved = False) Then
            'If we are currently writing the data (resulting from a commit) AND this rec MUST be 
            'written AND we find a record that has no changes, then that
            'means that this record MUST be saved during the next ReAutoSave.
            Me.IsReAutoSaveRequired = True
        End If

        If (TypeOf rec Is ISavesData) Then
            AddHandler DirectCast(rec, ISavesData).SavedData, AddressOf CachedRecord_SavedRecord
        End If
    End Sub

    Private Sub OnRecordUnCached(ByVal rec As ICacheableRecord)
        If (TypeOf rec Is ISavesData) Then
            RemoveHandler DirectCast(rec, ISavesData).SavedData, AddressOf CachedRecord_SavedRecord
        End If
    End Sub

    ''' <summary>
    ''' Uses the record's own TableAccess for the primary-key check and logs errors without
    ''' throwing.
    ''' </summary>
    Public Function CacheRecord(ByVal rec As ICacheableRecord, ByVal bReplaceExistingObject As Boolean) As Boolean
        Return Me.CacheRecord(rec, bReplaceExistingObject, False, rec.TableAccess)
    End Function

    ''' <summary>
    ''' The Hashtable indexer returns Nothing when the key is absent.
    ''' </summary>
    Public Function GetCachedRecord(ByVal hashkey As RecordCacheHashKey) As ICacheableRecord
        Return CType(Me.RecordCache(hashkey), ICacheableRecord)

    End Function

#End Region

#End Region

#Region "ListCache"

#Region "Functions"

    ''' <summary>
    ''' Each part sits in a fixed position separated by newlines, and absent parts leave empty
    ''' lines. Example: only a type, pageIndex 0 and pageSize 10 give the type name, eight newlines,
    ''' "0", a newline and "10". The distinct XML root names S1, S2 and S3 keep the three column
    ''' selections apart.
    ''' </summary>
    Public Shared Function GetListCacheHashKey(ByVal t As Type, ByVal method As String, ByVal requestedCols As SqlBuilderColumnSelection, ByVal workingSelCols As SqlBuilderColumnSelection, ByVal distinctSelCols As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
        Dim sb As New Text.StringBuilder(1024)

        If Not IsNothing(t) Then sb.Append(t.ToString())
        sb.Append(Environment.NewLine)
        If Not IsNothing(method) Then sb.Append(method)
        sb.Append(Environment.NewLine)

        If Not IsNothing(requestedCols) Then sb.Append(requestedCols.SerializeToXml("S1").OuterXml)
        sb.Append(Environment.NewLine)
        If Not IsNothing(workingSelCols) Then sb.Append(workingSelCols.SerializeToXml("S2").OuterXml)
        sb.Append(Environment.NewLine)
        If Not IsNothing(distinctSelCols) Then sb.Append(distinctSelCols.SerializeToXml("S3").OuterXml)
        sb.Append(Environment.NewLine)
        If join IsNot Nothing Then sb.Append(join.SerializeToXml("J").OuterXml)
        sb.Append(Environment.NewLine)
        If filter IsNot Nothing Then sb.Append(filter.SerializeToXml("F").OuterXml)
        sb.Append(Environment.NewLine)
        If orderBy IsNot Nothing Then sb.Append(orderBy.SerializeToXml("O").OuterXml)
        sb.Append(Environment.NewLine)
        sb.Append(pageIndex)
        sb.Append(Environment.NewLine)
        sb.Append(pageSize)

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Returns True when the key was added or replaced, and False when the key exists and
    ''' replacement was not asked for. A Nothing key makes the Hashtable throw, which is then logged
    ''' and thrown or turned into False depending on bThrowOnError.
    ''' </summary>
    Public Function CacheList(ByVal hashkey As String, ByVal listData As Pair, ByVal bReplaceExistingObject As Boolean, ByVal bThrowOnError As Boolean) As Boolean
        Try
            If Not Me.ListCache.ContainsKey(hashkey) Then
                Me.ListCache.Add(hashkey, listData)

                Return True
            Else
                If bReplaceExistingObject Then
                    Me.ListCache.Remove(hashkey)
                    Me.ListCache.Add(hashkey, listData)

                    Return True
                End If
            End If
        Catch Ex As Exception
            Ex = New Exception("Unable to update the transaction record cache.", Ex)


            ' The log shows only whether the list data is "Nothing" or a "Pair", not its content.
            Dim sMessage As String = String.Format("Error in {0}.CacheList({1}, {2}, {3}, {4})", _
                Me.GetType().ToString(), hashkey, IIf(IsNothing(listData), "Nothing", "Pair"), bReplaceExistingObject, bThrowOnError) _
                & Constants.vbNewLine & Ex.ToString()

            MiscUtils.LogApplicationEvent(sMessage, EventLogEntryType.Warning, False)

            If bThrowOnError Then
                Throw Ex
            End If
        End Try

        Return False
    End Function

    Public Function CacheList(ByVal hashkey As String, ByVal list As Pair, ByVal bReplaceExistingObject As Boolean) As Boolean
        Return CacheList(hashkey, list, bReplaceExistingObject, False)
    End Function

    ''' <summary>
    ''' Returns Nothing for a missing key.
    ''' </summary>
    Public Function GetCachedList(ByVal hashkey As String) As Pair

        Return CType(Me.ListCache(hashkey), Pair)
    End Function


    ''' <summary>
    ''' Only the list cache is emptied; cached records and drill-downs stay.
    ''' </summary>
    Public Sub ClearCachedLists()
        Me.ListCache.Clear()
    End Sub

#End Region

#End Region

#Region "DrillDownCache"

#Region "Functions"

    ''' <summary>
    ''' Follows the same add, replace and error rules as CacheList, but on the drill-down cache.
    ''' </summary>
    Public Function CacheDrillDown(ByVal hashkey As String, ByVal drillDownData As Pair, ByVal bReplaceExistingObject As Boolean, ByVal bThrowOnError As Boolean) As Boolean
        Try
            If Not Me.DrillDownCache.ContainsKey(hashkey) Then
                Me.DrillDownCache.Add(hashkey, drillDownData)

                Return True
            Else
                If bReplaceExistingObject Then
                    Me.DrillDownCache.Remove(hashkey)
                    Me.DrillDownCache.Add(hashkey, drillDownData)

                    Return True
                End If
            End If
        Catch Ex As Exception
            Ex = New Exception("Unable to update the transaction record cache.", Ex)

            Dim sMessage As String = String.Format("Error in {0}.CacheDrillDown({1}, {2}, {3}, {4})", _
                Me.GetType().ToString(), hashkey, IIf(IsNothing(drillDownData), "Nothing", "Pair"), bReplaceExistingObject, bThrowOnError) _
                & Constants.vbNewLine & Ex.ToString()

            MiscUtils.LogApplicationEvent(sMessage, EventLogEntryType.Warning, False)

            If bThrowOnError Then
                Throw Ex
            End If
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing for a missing key.
    ''' </summary>
    Public Function GetCachedDrillDown(ByVal hashkey As String) As Pair
        Return CType(Me.DrillDownCache(hashkey), Pair)
    End Function

    Public Sub ClearCachedDrillDowns()
        Me.DrillDownCache.Clear()
    End Sub

#End Region

#End Region


#Region " Debug and Trace Methods, e.g. IDbCommand, SQL text, Timing "

    ''' <summary>
    ''' When both trace and log are off, the command runs with no timer or Try. Otherwise the
    ''' Finally block logs a success after the command returns its count, and a failure is logged
    ''' with its exception before being rethrown. The behavior is passed as Nothing, so the summary
    ''' leaves out the CommandBehavior section.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal command As IDbCommand) As Integer
        Dim bTraceDbCommand As Boolean = TraceUtils.IsTraceDbCommandEnabled()
        Dim bLogDbCommand As Boolean = TraceUtils.IsLogDbCommandEnabled()
        If (bTraceDbCommand = False) AndAlso (bLogDbCommand = False) Then
            Return command.ExecuteNonQuery()
        End If

        Dim Ludt As New IntervalTimer
        Dim bSuccess As Boolean = True

        Try
            Ludt.Start()
            Try
                Return command.ExecuteNonQuery()
            Finally
                Ludt.Stop()
            End Try

        Catch ex1 As Exception
            bSuccess = False
            If (bTraceDbCommand = True) OrElse (bLogDbCommand = True) Then
                LogDbCommandExecution(command, Nothing, ex1, Ludt.GetStartTime(), Ludt.GetTimeSpan())
            End If
            ' A bare Throw rethrows the original exception with its stack trace.
            Throw
        Finally
            If (bTraceDbCommand = True) OrElse (bLogDbCommand = True) Then
                If bSuccess Then
                    LogDbCommandExecution(command, Nothing, Nothing, Ludt.GetStartTime(), Ludt.GetTimeSpan())
                End If
            End If
        End Try
    End Function

    Public Shared Function ExecuteReader(ByVal command As IDbCommand) As IDataReader
        Return ExecuteReader(command, CommandBehavior.Default)
    End Function

    ''' <summary>
    ''' Uses the same timing and logging pattern as ExecuteNonQuery, and the behavior is passed on
    ''' so it appears in the summary.
    ''' </summary>
    Public Shared Function ExecuteReader(ByVal command As IDbCommand, ByVal behavior As CommandBehavior) As IDataReader
        Dim bTraceDbCommand As Boolean = TraceUtils.IsTraceDbCommandEnabled()
        Dim bLogDbCommand As Boolean = TraceUtils.IsLogDbCommandEnabled()
        If (bTraceDbCommand = False) AndAlso (bLogDbCommand = False) Then
            Return command.ExecuteReader(behavior)
        End If

        Dim Ludt As New IntervalTimer
        Dim bSuccess As Boolean = True

        Try
            Ludt.Start()
            Try
                Return command.ExecuteReader(behavior)
            Finally
                Ludt.Stop()
            End Try

        Catch ex1 As Exception
            bSuccess = False
            If (bTraceDbCommand = True) OrElse (bLogDbCommand = True) Then
                LogDbCommandExecution(command, behavior, ex1, Ludt.GetStartTime(), Ludt.GetTimeSpan())
            End If
            Throw
        Finally
            If (bTraceDbCommand = True) OrElse (bLogDbCommand = True) Then
                If bSuccess Then
                    LogDbCommandExecution(command, behavior, Nothing, Ludt.GetStartTime(), Ludt.GetTimeSpan())
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' The flags are read again. Any exception during logging is swallowed after a warning is
    ''' written, so a command that ran is never reported as failed because of logging.
    ''' </summary>
    Private Shared Sub LogDbCommandExecution(ByVal command As IDbCommand, ByVal behavior As Object, ByVal ex As Exception, ByVal startTime As DateTime, ByVal duration As TimeSpan)
        Try
            Dim bTraceDbCommand As Boolean = TraceUtils.IsTraceDbCommandEnabled()
            Dim bLogDbCommand As Boolean = TraceUtils.IsLogDbCommandEnabled()
            If (bTraceDbCommand = False) AndAlso (bLogDbCommand = False) Then
                Exit Sub
            End If

            Dim sSummary As String = Nothing
            Dim sUserMessage As String = Nothing

            'Create summary
            sSummary = CreateSummary(command, behavior, ex, startTime, duration)

            Dim bSuccess As Boolean = IsNothing(ex)

            'If Trace.IsEnabled Then Trace (from ASP.NET)
            If (bTraceDbCommand = True) Then
                TraceUtils.Trace_DbCommandExecution(bSuccess, duration, sSummary, Nothing)
            End If

            'Log to the Event Log
            If ((bLogDbCommand = True) AndAlso IsNothing(sUserMessage)) Then
                MiscUtils.LogApplicationEvent(sSummary, EventLogEntryType.Information, False)
            End If
        Catch ex2 As Exception
            'Don't let logging impact the ability to actually run the database commands our application needs run.
            Dim strError As String = String.Format("Error in SqlTransaction.LogDbCommandExecution(...):{0}{1}", Environment.NewLine, ex2.ToString())
            MiscUtils.LogApplicationEvent(strError, EventLogEntryType.Warning, False)
        End Try
    End Sub

    ''' <summary>
    ''' Each line has a label, a colon, a tab and the value. The start time uses the sortable "s"
    ''' format plus the millisecond without padding, so 5 ms shows as ".5". The final Trim removes
    ''' the trailing newlines.
    ''' </summary>
    Friend Shared Function CreateSummary(ByVal command As IDbCommand, ByVal behavior As Object, ByVal ex As Exception, ByVal startTime As DateTime, ByVal duration As TimeSpan) As String
        Dim sb As New Text.StringBuilder(1024)

        sb.Append("SQL Command Executed:")
        sb.Append(Environment.NewLine)

        sb.AppendFormat("{2}:{1}{3}{0}", Environment.NewLine, vbTab, "Executed at", startTime.ToString("s") & "." & startTime.Millisecond)
        sb.AppendFormat("{2}:{1}{3}{0}", Environment.NewLine, vbTab, "Execution duration", duration.TotalMilliseconds & "ms")

        sb.Append(Environment.NewLine)

        If (IsNothing(ex) = False) Then
            sb.Append("Exception Details:")
            sb.Append(Environment.NewLine)
            sb.Append(ex.ToString())
            sb.Append(Environment.NewLine)
            sb.Append(Environment.NewLine)
        End If

        If (IsNothing(behavior) = False) Then
            Dim cbehavior As CommandBehavior = CType(behavior, CommandBehavior)
            sb.Append("CommandBehavior:")
            sb.Append(Environment.NewLine)
            sb.Append(cbehavior.ToString())
            sb.Append(Environment.NewLine)
            sb.Append(Environment.NewLine)
        End If

        sb.Append("Command Details:")
        sb.Append(Environment.NewLine)
        sb.Append(CreateSummary(command))
        sb.Append(Environment.NewLine)

        Return sb.ToString().Trim()
    End Function

    ''' <summary>
    ''' Throws when the command is Nothing. Each parameter is written inside its own Try, so a
    ''' parameter whose properties fail adds an error line and the rest are still listed.
    ''' </summary>
    Friend Shared Function CreateSummary(ByVal command As IDbCommand) As String
        If (IsNothing(command)) Then
            Throw New ArgumentNullException("command")
        End If

        Dim sb As New Text.StringBuilder(1024)

        'IDbCommand
        sb.AppendFormat("{2}:{1}{3}{0}", Environment.NewLine, vbTab, "ToString()", command.ToString())
        ' CommandText goes on its own indented line under its label, because the newline comes
        ' before the tab.
        sb.AppendFormat("{2}:{0}{1}{3}{0}", Environment.NewLine, vbTab, "CommandText", command.CommandText)
        sb.AppendFormat("{2}:{1}{3}{0}", Environment.NewLine, vbTab, "CommandTimeout", command.CommandTimeout)
        sb.AppendFormat("{2}:{1}{3}{0}", Environment.NewLine, vbTab, "CommandType", command.CommandType)

        sb.AppendFormat("{2}:{1}{3}{0}", Environment.NewLine, vbTab, "Connection", command.Connection)
        sb.AppendFormat("{2}:{1}{3}{0}", Environment.NewLine, vbTab, "Connection.Database", command.Connection.Database)
        sb.AppendFormat("{2}:{1}{3}{0}", Environment.NewLine, vbTab, "Connection.State", command.Connection.State)

        'IDataParameterCollection
        sb.AppendFormat("{2}:{1}{3}{0}", Environment.NewLine, vbTab, "Parameter Count", command.Parameters.Count)
        If (0 < command.Parameters.Count) Then

            Dim param As Object = DirectCast(command.Parameters, IList).Item(0)
            Dim p As Integer = 0
            ' p counts from 0 and gives the parameter number in the output.
            For Each param In command.Parameters
                sb.AppendFormat("Parameter #{1}:{0}", Environment.NewLine, p)

                Try
                    'All params:
                    sb.AppendFormat("{1}{2}:{1}{3}{0}", Environment.NewLine, vbTab, ".ToString()", param.ToString())

                    'IDataParameter
                    If (TypeOf (param) Is IDataParameter) Then
                        Dim idparam As IDataParameter = CType(param, IDataParameter)
                        sb.AppendFormat("{1}{2}:{1}{3}{0}", Environment.NewLine, vbTab, _
                            ".DbType", idparam.DbType)
                        sb.AppendFormat("{1}{2}:{1}{3}{0}", Environment.NewLine, vbTab, _
                            ".Direction", idparam.Direction)
                        sb.AppendFormat("{1}{2}:{1}{3}{0}", Environment.NewLine, vbTab, _
                            ".IsNullable", idparam.IsNullable)
                        sb.AppendFormat("{1}{2}:{1}{3}{0}", Environment.NewLine, vbTab, _
                            ".ParameterName", idparam.ParameterName)

                        Dim value As Object = idparam.Value
                        ' A DBNull value is shown as the text NULL.
                        If (IsDBNull(value) = True) Then
                            value = "NULL"
                        End If
                        sb.AppendFormat("{1}{2}:{0}{1}{1}{3}{0}", Environment.NewLine, vbTab, _
                            ".Value", value.ToString())
                    End If

                    'IDbDataParameter
                    If (TypeOf (param) Is IDbDataParameter) Then
                        Dim idbparam As IDbDataParameter = CType(param, IDbDataParameter)
                        sb.AppendFormat("{1}{2}:{1}{3}{0}", Environment.NewLine, vbTab, _
                            ".Precision", idbparam.Precision)
                        sb.AppendFormat("{1}{2}:{1}{3}{0}", Environment.NewLine, vbTab, _
                            ".Scale", idbparam.Scale)
                        sb.AppendFormat("{1}{2}:{1}{3}{0}", Environment.NewLine, vbTab, _
                            ".Size", idbparam.Size)
                    End If

                Catch param_ex As Exception
                    'Don't let param logging impact the ability to actually run the database commands our application needs run.
                    sb.AppendFormat("Error logging info for Parameter #{1}:{0}{2}{0}", Environment.NewLine, p, param_ex.ToString())
                End Try

                p = p + 1
            Next
        End If

        Return sb.ToString().Trim()
    End Function

#End Region

#Region "SqlTransactionPool class"

    ''' <summary>
    ''' Holds the per-thread instance used by the static accessors. The constructor is private and
    ''' every member is Shared, so it is never instantiated.
    ''' </summary>
    Private Class SqlTransactionPool

        ''' <summary>
        ''' ThreadStatic gives each thread its own slot, so an instance created on one thread cannot
        ''' be reached through GetExistingTransaction on another.
        ''' </summary>
        <ThreadStatic()> Private Shared _ThreadInstance As SqlTransaction

        Private Sub New()
            ' Private constructor so that no class can create a SqlTransactionPool object directly
        End Sub

        Public Shared Property ThreadInstance() As SqlTransaction
            Get
                Return _ThreadInstance
            End Get
            Set(ByVal Value As SqlTransaction)
                _ThreadInstance = Value
            End Set
        End Property

        ''' <summary>
        ''' Creates the instance lazily but leaves ReferenceCount alone; the outer
        ''' GetOrCreateTransaction raises it.
        ''' </summary>
        Public Shared Function GetOrCreateTransaction() As SqlTransaction
            If _ThreadInstance Is Nothing Then
                _ThreadInstance = New SqlTransaction()
                _ThreadInstance.ThreadId = Threading.Thread.CurrentThread.Name
            End If

            Return _ThreadInstance
        End Function
    End Class
#End Region

End Class

End Namespace
