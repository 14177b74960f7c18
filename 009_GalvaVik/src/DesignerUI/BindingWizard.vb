' Holds the state and controls of a Windows Forms dialog that edits the binding definition of a
' single component, with a shared Instance pointing at the live form. The constructor disposes any
' form already open before registering itself, and Dispose clears the shared reference again, so
' at most one dialog is reachable through Instance at a time. Friend properties carry the session
' state that other code reads when the dialog closes: the component definition, a dirty flag,
' flags for events still to raise, and three file lists for the project update. The declared
' events let other code react to bindings, display styles, types and passthrough attributes
' changing.
Option Strict Off
Option Explicit On 
Imports System.Management
Imports GalvaVik.DesignerUI.DesignerUIUtility
Imports GalvaVik.Data.Action
Imports GalvaVik.IDEFeaturesWebService
Imports GalvaVik.Designer

Namespace DesignerUI

#Region "BindingWizard"

    ''' <summary>
    ''' Main window of the property binder
    ''' 
    ''' Some main properties that are specific to the property binder:
    '''  -ComponentBinding: CDF structure of the current component, which 
    '''                     represents the component binding information
    '''  -CbfIsDirty:       if true, CBF has been changed during the current
    '''                     session inside the property binder.  This changes
    '''                     are really should happen, so when the bidner is 
    '''                     accepted, the changes would be saved
    '''
    ''' </summary>
    ''' <remarks></remarks>
    Partial Class BindingWizard
        Inherits System.Windows.Forms.Form


#Region "Member Variables"

        Private _layoutFileName As String
        Private _fullParentPath As String
        Private _cbfPath As String
        Private _selfNode As BinderTreeNode
        Private _allFoundNodes As ArrayList
        Private _bindingMode As BindingMode
        Private Const TAB_HEIGHT_DELTA As Integer = 20
        ''' <summary>
        ''' Despite the constant-style name, this is an instance field rather than a Const, so each
        ''' form has its own copy and it can be reassigned at run time.
        ''' </summary>
        Private DIALOG_TITLE_PREFIX As String = "Properties - "
        Private _TEMPLATE_ALTITEM As String = "AlternatingItemTemplate"
        Private _TEMPLATE_ITEM As String = "ItemTemplate"
        Private _TEMPLATE_HEADER As String = "HeaderTemplate"
        Private _TEMPLATE_FOOTER As String = "FooterTemplate"
        Private _TEMPLATE_SEPARATOR As String = "SeparatorTemplate"

        Private _startingNode As BinderTreeNode
        Private _startingNodeName As String

        Friend imageComponentBindings As System.Drawing.Image
        Friend imageRoleBasedSecurity As System.Drawing.Image
        Friend imageCreateQuery As System.Drawing.Image
        ''' <summary>
        ''' The two form widths differ by 215 pixels (728 - 513) while the two tree widths differ by
        ''' 200 (200 - 0), so the form width is not simply the tree width added to a fixed base.
        ''' </summary>
        Private Const BINDER_WIDTH_TREE_SHOWING As Integer = 728
        Private Const BINDER_WIDTH_TREE_HIDDEN As Integer = 513
        Private Const TREE_WIDTH_SHOWING As Integer = 200
        Private Const TREE_WIDTH_HIDDEN As Integer = 0
        Private _currentTreeWidth As Integer
        Private _convertToAscx As Boolean
        Private _convertToAspx As Boolean
        Private _fullLayoutPath As String

        ''' <summary>
        ''' Shared by every BindingWizard, so it outlives any single form; the constructor sets it
        ''' and Dispose resets it to Nothing.
        ''' </summary>
        Private Shared _instance As BindingWizard

        ''' <summary>
        ''' The component definition being edited; it is only reachable through ComponentBinding,
        ''' which does no validation and accepts Nothing.
        ''' </summary>
        Private _componentBinding As Cdf.ComponentDefinition

        'This flag is used to check whether the CBF is been changed in the
        'current session.  It's important, when a dialog is closing and if 
        'the user ack saving, then we'll rewrite the cbf out to disk. (if 
        'cbfIsDirty is false, then there's no need to rewrite to cbf)
        Private _cbfIsDirty As Boolean

        Private _passthroughsHavechanged As Boolean

        'Flags used to indicate whether events need to be raised when we exit the binder
        Private _raiseDeferredRefreshEvent As Boolean
        Private _raiseComponentChangedEvent As Boolean
        Private _changedComponentLayoutFileName As String

        ''' <summary>
        ''' No setter exists for this flag; only code inside the class can change it, and outside
        ''' code reads it through CbfIsVirtual.
        ''' </summary>
        Private _cbfIsVirtual As Boolean

        'Files whose additions need to be propagated to the project files
        Private _filesToAddToProjFileOnExit As ArrayList
        Private _filesToDeleteFromProjFileOnExit As ArrayList
        Private _filesToDeleteOnExit As ArrayList

        Private _appExplorerTreeNeedsRefresh As Boolean

        ''' <summary>
        ''' Starts as an empty string rather than Nothing, so code comparing against it does not
        ''' need a Nothing check.
        ''' </summary>
        Private _presentationLayerTextToSelect As String = ""

        ''' <summary>
        ''' These match the Win32 values for the system-command message and its close command, the
        ''' message sent when the window's close box or system-menu Close is used.
        ''' </summary>
        Private Const WM_SYSCOMMAND As Integer = &H112
        Private Const SC_CLOSE As Integer = &HF060
        Private _defaultHeight As Integer = 650
        Private _currentStartTab As StartingTab
        ''' <summary>
        ''' Shared, so a mode stored here carries over to later forms; it starts at Basic.
        ''' </summary>
        Private Shared _defaultStartingMode As BindingMode = BindingMode.Basic
        ''' <summary>
        ''' Shared Hashtable, so its entries survive the disposal of one form and are visible to the
        ''' next instance in the same process.
        ''' </summary>
        Private Shared SizesLocations As New Hashtable

#End Region

#Region "Accessors"
        Friend ReadOnly Property CurrentBindingMode() As BindingMode
            Get
                Return _bindingMode
            End Get
        End Property

        Friend ReadOnly Property ConvertToAscx() As Boolean
            Get
                Return _convertToAscx
            End Get
        End Property

        Friend ReadOnly Property ConvertToAspx() As Boolean
            Get
                Return _convertToAspx
            End Get
        End Property

        Friend Property FullLayoutPath() As String
            Get
                Return _fullLayoutPath
            End Get
            Set(ByVal Value As String)
                _fullLayoutPath = Value
            End Set
        End Property


        ''' <summary>
        ''' Returns Nothing before the first form is built and after the current one is disposed, so
        ''' callers must check it before use.
        ''' </summary>
        Friend Shared ReadOnly Property Instance() As BindingWizard
            Get
                Return _instance
            End Get
        End Property

        Friend Property ComponentBinding() As Cdf.ComponentDefinition
            Get
                Return _componentBinding
            End Get
            Set(ByVal Value As Cdf.ComponentDefinition)
                _componentBinding = Value
            End Set
        End Property

        ''' <summary>
        ''' A plain flag with no side effects; setting it does not save anything, it only records
        ''' that the definition should be written out when the dialog closes.
        ''' </summary>
        Friend Property CbfIsDirty() As Boolean
            Get
                Return _cbfIsDirty
            End Get
            Set(ByVal Value As Boolean)
                _cbfIsDirty = Value
            End Set
        End Property

        ''' <summary>
        ''' A separate flag from CbfIsDirty; setting one does not change the other.
        ''' </summary>
        Friend Property PassthroughsHaveChanged() As Boolean
            Get
                Return _passthroughsHavechanged
            End Get
            Set(ByVal Value As Boolean)
                _passthroughsHavechanged = Value
            End Set
        End Property

        Friend Property RaiseDeferredRefreshEvent() As Boolean
            Get
                Return _raiseDeferredRefreshEvent
            End Get
            Set(ByVal Value As Boolean)
                _raiseDeferredRefreshEvent = Value
            End Set
        End Property

        Friend Property RaiseComponentChangedEvent() As Boolean
            Get
                Return _raiseComponentChangedEvent
            End Get
            Set(ByVal Value As Boolean)
                _raiseComponentChangedEvent = Value
            End Set
        End Property

        Friend Property ChangedComponentLayoutFileName() As String
            Get
                Return _changedComponentLayoutFileName
            End Get
            Set(ByVal Value As String)
                _changedComponentLayoutFileName = Value
            End Set
        End Property

        Friend ReadOnly Property CbfIsVirtual() As Boolean
            Get
                Return _cbfIsVirtual
            End Get
        End Property

        ''' <summary>
        ''' Each of the three lists must already be assigned, since calling Clear on a list that is
        ''' Nothing throws NullReferenceException. Using the field directly or through the property
        ''' reaches the same list.
        ''' </summary>
        Friend Sub ClearFileList()
            Me.FilesToAddToProjFileOnExit.Clear()
            _filesToDeleteFromProjFileOnExit.Clear()
            Me.FilesToDeleteOnExit.Clear()
        End Sub

        ''' <summary>
        ''' The setters swap the list reference rather than copying items, so any other holder of
        ''' the same ArrayList sees later Add and ClearFileList calls on it.
        ''' </summary>
        Friend Property FilesToAddToProjFileOnExit() As ArrayList
            Get
                Return _filesToAddToProjFileOnExit
            End Get
            Set(ByVal Value As ArrayList)
                _filesToAddToProjFileOnExit = Value
            End Set
        End Property

        Friend Property FilesToDeleteFromProjFileOnExit() As ArrayList
            Get
                Return _filesToDeleteFromProjFileOnExit
            End Get
            Set(ByVal Value As ArrayList)
                _filesToDeleteFromProjFileOnExit = Value
            End Set
        End Property
        Friend Property FilesToDeleteOnExit() As ArrayList
            Get
                Return _filesToDeleteOnExit
            End Get
            Set(ByVal Value As ArrayList)
                _filesToDeleteOnExit = Value
            End Set
        End Property

        Friend Property AppExplorerTreeNeedsRefresh() As Boolean
            Get
                Return _appExplorerTreeNeedsRefresh
            End Get
            Set(ByVal Value As Boolean)
                _appExplorerTreeNeedsRefresh = Value
            End Set
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Order matters: disposing the old form runs its Dispose, which sets _instance to Nothing,
        ''' and only then is _instance set to this form. Doing these steps the other way round would
        ''' leave Instance as Nothing while the new form is alive.
        ''' </summary>
        Friend Sub New()
            If (Not _instance Is Nothing) Then
                _instance.Dispose()
            End If

            _instance = Me
            'This call is required by the Windows Form Designer.
            InitializeComponent()
        End Sub 'New

        ''' <summary>
        ''' Resets both conversion flags to False; the read-only ConvertToAscx and ConvertToAspx
        ''' properties expose them, so only class code can turn them on.
        ''' </summary>
        Private Sub InitializeConversionProperties()
            _convertToAscx = False
            _convertToAspx = False
        End Sub

#End Region

#Region "Dispose"

        'Form overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Child components are disposed only on an explicit Dispose call, not when disposing
            ' is False, which follows the standard Dispose(Boolean) pattern.
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
            ' This clears the shared reference whichever form is being disposed, after the base
            ' class has finished releasing the window.
            _instance = Nothing

            'Added this to recover from the memory leak.
            Try
                ' A forced full collection runs on every dispose; any exception from it is
                ' swallowed so that disposal still completes.
                System.GC.Collect()
            Catch ex As Exception
            End Try
        End Sub 'Dispose

#End Region

#Region "Variable Declaration"

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer
        ''' <summary>
        ''' The WithEvents declarations let handler methods bind to these controls with Handles
        ''' clauses; the controls themselves are created in InitializeComponent, which the
        ''' constructor calls.
        ''' </summary>
        Friend WithEvents splitBinderMain As System.Windows.Forms.Splitter
        Friend WithEvents pnlBinderMain As System.Windows.Forms.Panel
        Friend WithEvents tabctrlBinderMain As Crownwood.DotNetMagic.Controls.TabControl
        Friend WithEvents tabpageBindings As Crownwood.DotNetMagic.Controls.TabPage
        Friend WithEvents tabpageProperties As Crownwood.DotNetMagic.Controls.TabPage
        Friend WithEvents tabpageSecurity As Crownwood.DotNetMagic.Controls.TabPage
        Friend WithEvents pnlButtons As System.Windows.Forms.Panel
        Friend WithEvents btnUnbindTag As System.Windows.Forms.Button
        Friend WithEvents btnOK As System.Windows.Forms.Button
        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents btnHelp As System.Windows.Forms.Button
        Friend WithEvents treeBinderMain As BinderTreeView
        Friend WithEvents usrPropertiesBinder As PropertiesBinder
        Friend WithEvents usrSecurityBinder As SecurityBinder
        Friend WithEvents tabpageStyles As Crownwood.DotNetMagic.Controls.TabPage
        Friend WithEvents tabpageControlType As Crownwood.DotNetMagic.Controls.TabPage
        Friend WithEvents btnBasicAdvanced As System.Windows.Forms.Button
        Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
        Friend WithEvents pnlTagText As System.Windows.Forms.Panel
        Friend WithEvents lblGenTagText As System.Windows.Forms.Label
        Friend WithEvents tabpageInitialize As Crownwood.DotNetMagic.Controls.TabPage
        Friend WithEvents btnVideo As System.Windows.Forms.Button
#End Region


#Region "Events"

        ''' <summary>
        ''' These events are Friend, so only code in the same assembly can attach handlers, and only
        ''' this class can raise them with RaiseEvent.
        ''' </summary>
        Friend Event BinderExiting As BinderExitingEventHandler

        Friend Event EventsChanged As EventsChangedEventHandler

        'Tree Node has been bound (gray out the bound components in the tree view)
        Friend Event NodeBound As NodeBoundEventHandler

        'Tree Node has been unbound (white out the bound nodes back)
        Friend Event NodeUnBound As NodeUnBoundEventHandler

        Friend Event ComponentDisplayStyleChanged As ComponentDisplayStyleChangedEventHandler

        Friend Event ComponentTypeChanged As ComponentTypeChangedEventHandler

        Friend Event ComponentPassthroughAttributesChanged As ComponentPassthroughAttributesChangedEventHandler

#End Region

    End Class 'BindingWizard

#End Region

End Namespace
