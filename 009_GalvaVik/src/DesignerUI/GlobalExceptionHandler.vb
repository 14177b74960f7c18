Namespace DesignerUI

    Class GlobalExceptionHandler
        ''' <summary>
        ''' Two known stack-trace patterns are rewrapped with a clearer message. Every other
        ''' exception goes to the dialog unchanged.
        ''' </summary>
        Friend Sub OnThreadException(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
            Dim currentException As Exception = Nothing
            ' If inspecting the exception fails, for example when StackTrace is Nothing, the empty
            ' Catch still lets the original exception reach the dialog.
            Try
                currentException = e.Exception

                'if the exception is a InvalidOperationException (thrown when calling DestroyHandle() and WaitForHandle() on a destroyed handle, then modify it so we can detect
                If TypeOf currentException Is InvalidOperationException Then
                    If currentException.StackTrace.IndexOf("System.Runtime.InteropServices.GCHandle.Free()") >= 0 AndAlso _
                    currentException.StackTrace.IndexOf("Crownwood.DotNetMagic.Controls.TabControl.TestForKillingToolTip()") >= 0 Then
                        ' Throwing and catching gives the wrapper its own stack trace. The
                        ' original is kept as InnerException.
                        Try
                            Throw New InvalidOperationException(currentException.Message & " This may possibly be caused by certain video cards (e.g. 3dfx voodoo 4500 pci).", currentException)
                        Catch ex As Exception
                            currentException = ex
                        End Try
                        GoTo StopLoggingException
                    End If

                ElseIf TypeOf currentException Is System.ComponentModel.Win32Exception Then
                    'CreateCompatibleDIB() exception is caused by out of memory at OS GDI level (usually handle leaks of some sort) and all we can do is let the user know
                    If currentException.StackTrace.IndexOf("System.Windows.Forms.DibGraphicsBufferManager.CreateCompatibleDIB(") >= 0 AndAlso _
                        currentException.StackTrace.IndexOf("System.Windows.Forms.ScrollableControl.WndProc(") >= 0 Then
                        Try
                            Throw New OutOfMemoryException("Your system appears to be running out of available memory.  Please close any unneeded applications.", currentException)
                        Catch ex As Exception
                            currentException = ex
                        End Try
                    End If

                End If

            Catch
            End Try

StopLoggingException:
            ' The dialog is shown only when ExceptionDialogNeeded agrees. Pressing OK then opens
            ' the support form.
            If GlobalErrorDialog.ExceptionDialogNeeded(currentException) Then
                Using dlg As GlobalErrorDialog = New GlobalErrorDialog(currentException)
                    If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                        Using frm As New ContactTechnicalSupport()
                            frm.ShowDialog()
                        End Using
                    End If
                End Using
            End If

        End Sub
    End Class

End Namespace
