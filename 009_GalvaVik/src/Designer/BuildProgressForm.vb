Namespace Designer

    Partial Class BuildProgressForm

        ''' <summary>
        ''' Win32 WM_SYSCOMMAND (0x0112) and SC_CLOSE (0xF060). They identify a close request from
        ''' the system menu, the title-bar button or Alt+F4.
        ''' </summary>
        Friend Const WM_SYSCOMMAND As Integer = 274
        Friend Const SC_CLOSE As Integer = 61536

        Friend _isCancelled As Boolean
        Friend _hasErrors As Boolean
        Friend _hasWarnings As Boolean
        Friend _buildSucceeded As Boolean
        Friend _isFirstTimeRun As Boolean
        Friend _errorMessage As String
        Friend _errors As ArrayList
        Friend _warnings As ArrayList
        Friend _autoClose As Boolean
        Friend _isClosed As Boolean
        Friend _allowClose As Boolean
        Friend _showMessageCallback As ShowBuildMessageCallback
        Friend _incrementCountCallback As IncrementCountCallback
        Friend _setEnabledCallback As SetEnabledCallback
        ''' <summary>
        ''' Shared, so every form instance uses the same reporter.
        ''' </summary>
        Friend Shared _progressReporter As GalvaVik.DesignerUI.ProgressReporter

        ''' <summary>
        ''' Values 0 to 3 select a counter; None (4) selects no counter.
        ''' </summary>
        Friend Enum Increment As Integer
            HTMLLayout = 0
            CodeFile = 1
            StoreProcedure = 2
            ASPX = 3
            None = 4
        End Enum

        Public Delegate Sub SetControlEnabledCallback(ByVal ctrl As Control, ByVal enabled As Boolean)
        ''' <summary>
        ''' The event lets the calling thread wait until the UI thread has shown the message.
        ''' </summary>
        Public Delegate Sub ShowBuildMessageCallback(ByVal e As BuildMessage, ByRef done As System.Threading.AutoResetEvent)
        Public Delegate Sub IncrementCountCallback(ByVal increment As Increment)
        Public Delegate Sub SetEnabledCallback(ByVal enabled As Boolean)

    End Class

End Namespace
