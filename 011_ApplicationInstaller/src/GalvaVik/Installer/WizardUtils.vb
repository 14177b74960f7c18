' Holds shared helpers for the installer wizard. It provides constants for folder validation and
' authentication modes, and version checks that choose the ASP.NET worker account name. It also
' looks up database connections by name and wraps modal MessageBox calls. Each message wrapper
' attaches its box to the owner control when one is given, and shows an unowned box when the owner
' is Nothing.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Web.HttpUtility

Imports BaseClasses.Utils
Imports BaseClasses.Configuration.ApplicationSettings
Imports BaseClasses.Configuration
Namespace GalvaVik.Installer
Friend Class WizardUtils
    Friend Const dashes As String = "--------------------------------------------------------------------"
    ''' <summary>
    ''' This accepts a drive letter and colon followed by zero or more backslash-led segments. Those
    ''' segments may not contain \ / : * ? " &lt; &gt; or |. For example, "C:" and "C:\Apps\Site"
    ''' match, while "C:/Apps" and "1:\x" do not.
    ''' </summary>
    Friend Const DirectoryRegexpPattern As String = "^[a-zA-Z][:]([\\][^\\/\:\*\?\""\<\>\|]*){0,}$"
    Friend Const DEFAULT_THEME As String = "Kilimanjaro"
    
    Friend Const USE_WINDOWS_AUTHENTICATION As String = "WindowsAuthentication"
    Friend Const USE_SQLSERVER_AUTHENTICATION As String = "SQLServerAuthentication"
    
    ''' <summary>
    ''' As written, the three version checks all return False. GetAspnetAccount therefore yields
    ''' "aspnet", and GetAspnetAccountFull yields "aspnet_wp".
    ''' </summary>
    Friend Shared Function IsIIS50() As Boolean
        Return False
        
    End Function
    
    Friend Shared Function IsIIS60() As Boolean
        Return False
        
    End Function
    
    Friend Shared Function IsIIS51() As Boolean
        Return False
        
    End Function
    
    Friend Shared Function GetAspnetAccount() As String
        If IsIIS60() Then
            Return "NETWORK SERVICE"
            
        Else
            Return "aspnet"
            
        End If
        
    End Function
    
    Friend Shared Function GetAspnetAccountFull() As String
        If IsIIS60() Then
            Return "NETWORK SERVICE"
            
        Else
            Return "aspnet_wp"
            
        End If
        
    End Function
    
    ''' <summary>
    ''' A new connection list is built on every call, and the named entry is taken from it.
    ''' </summary>
    Friend Shared Function GetDBConnectionObject(Byval connectionName as String) As DatabaseConnection
        Dim dbc As DatabaseConnectionList
        dbc = New DatabaseConnectionList()
        Return dbc.Item(connectionName)
    End Function
    
    ''' <summary>
    ''' This delegate matches the signature of ShowErrorsByMainThread, so that method can be passed
    ''' where a delegate is needed, such as Control.Invoke.
    ''' </summary>
    Public Delegate Sub ShowListOfMsgDelegate(ByVal owner As Control, ByVal title As String, ByVal errors As ArrayList)
    
    ' incoming error string can be empty string
    Friend Shared Sub ShowErrorsByMainThread(ByVal owner As Control, ByVal title As String, ByVal errors As ArrayList)
        ' Each item is appended on its own line below the heading. A Nothing list shows the
        ' heading alone.
        Dim errStr As String = "The following errors occurred:"
        
        If Not errors Is Nothing Then
            For Each err As String in errors
                errStr += vbCrLf & err
            Next
        End If
        
        If (owner Is Nothing) Then
            System.Windows.Forms.MessageBox.Show(errStr, title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            
        Else
            System.Windows.Forms.MessageBox.Show(owner, errStr, title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            
        End If
        
    End Sub
    
    ''' <summary>
    ''' This delegate matches the signature of ShowError.
    ''' </summary>
    Public Delegate Sub ShowMsgDelegate(ByVal owner As Control, ByVal title As String, ByVal err As String)
    
    ' incoming error string can be empty string
    Friend Shared Sub ShowError(ByVal owner As Control, ByVal title As String, ByVal errorStr As String)
        If (owner Is Nothing) Then
            System.Windows.Forms.MessageBox.Show(errorStr, title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            
        Else
            System.Windows.Forms.MessageBox.Show(owner, errorStr, title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            
        End If
        
    End Sub
    
    ' incoming info string can be empty string
    Private Shared Sub ShowInfoByMainThread(ByVal owner As Control, ByVal title As String, ByVal infoStr As String)
        
        If (owner Is Nothing) Then
            System.Windows.Forms.MessageBox.Show(infoStr, title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            
        Else
            System.Windows.Forms.MessageBox.Show(owner, infoStr, title, MessageBoxButtons.OK, MessageBoxIcon.Information)
        
        End If
        
    End Sub
    
    ''' <summary>
    ''' The default button is No, so pressing Enter declines. The function returns True only when
    ''' Yes is clicked.
    ''' </summary>
    Friend Shared Function ShowConfirm(ByVal owner As Control, ByVal title As String, ByVal errStr As String) As Boolean
        Dim response As DialogResult

        If owner Is Nothing Then
            response = System.Windows.Forms.MessageBox.Show(errStr, title, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
        Else
            response = System.Windows.Forms.MessageBox.Show(owner, errStr, title, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
        End If

        Return response = DialogResult.Yes
    End Function
End Class
End Namespace
