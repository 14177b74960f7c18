' Lays out a user control that shows a query as SELECT, FROM and WHERE sections, a row of query
' actions, and a hidden panel of interval, period and start-date inputs. The constructor runs
' InitializeComponent first. That method creates every child control and suspends layout while
' setting their bounds, then attaches them and resumes layout. The constructor then clears the
' foreign-key flag and gives WhereClauseTables an empty Hashtable. Dispose releases the components
' container, which owns the ToolTip, before the base control disposes the rest.
Imports System.CodeDom
Imports System.CodeDom.Compiler
Imports System.Windows.Forms.Design
Imports System.Drawing.Drawing2D
Imports GalvaVik.Builder
Imports System.ComponentModel

Namespace DesignerUI
Partial Class PageBuilderQueryPanel
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Backing field for FKClausesAdded; the constructor sets it to False.
    ''' </summary>
    Private _fkClausesAdded As Boolean
    ''' <summary>
    ''' Starts as Nothing until something assigns a list.
    ''' </summary>
    Private _otherPanelsInPage As System.Collections.ArrayList = Nothing
    Private _buttonStartPoint As System.Drawing.Point
    Private _buttonCount As Integer
    Private Const ORIGINAL_QUERY_PANEL_HEIGHT As Integer = 258
    Private Const BUTTON_PANEL_ORIGINAL_Y_LOCATION As Integer = 103
    Private Const ADD_BUTTON_TEXT As String = "Add"
    ''' <summary>
    ''' The ampersand makes A the Alt access key when this is button text; the proximity caption
    ''' uses P, so the two keys stay distinct.
    ''' </summary>
    Private Const ADD_WHERE_BUTTON_TEXT As String = "&Add WHERE Clause..."
    Private Const ADD_PROXIMITY_TEXT As String = "Add Geo-&Proximity Clause..."
    Private Const STARTING_X_POS As Integer = 30
    Private Const STARTING_Y_POS As Integer = 2
    Private Const BUTTON_WIDTH As Integer = 100
    Private Const BUTTON_HEIGHT As Integer = 25
    ''' <summary>
    ''' Same 184-pixel width as the rename and key buttons in pnlQueryInfo, which also start at x
    ''' 30, the value of STARTING_X_POS.
    ''' </summary>
    Private Const BUTTON_WHERE_WIDTH As Integer = 184
    ''' <summary>
    ''' Friend, so other code in the assembly can read it; it equals CRITERIA_ROW_OFFSET and
    ''' LABEL_HEIGHT, all 28 pixels.
    ''' </summary>
    Friend Const VERTICAL_OFFSET As Integer = 28
    ''' <summary>
    ''' Matches the 66-pixel starting height InitializeComponent gives pnlWhereClauses.
    ''' </summary>
    Friend Const INITIAL_PANEL_WHERECLAUSES_HEIGHT As Integer = 66
    Friend Const LABEL_WIDTH As Integer = 400
    Private Const LABEL_X_OFFSET As Integer = 110
    Private Const LABEL_Y_OFFSET As Integer = 4
    Private Const PIXELS_PER_CHARACTER As Integer = 6
    Private Const LABEL_HEIGHT As Integer = 28
    Private Const TEXTBOX_X_OFFSET As Integer = 8
    Private Const TEXTBOX_WIDTH As Integer = 80
    Private Const TEXTBOX_HEIGHT As Integer = 15
    Private Const TEXTBOX_NAME As String = "txtUrlQueryStringParamName"
    Private Const ADD_BUTTON_NAME_PREFIX As String = "btnAddButton"
    Private Const ADD_BUTTON_LABEL_NAME_PREFIX As String = "lblAddButtonLabel"
    Private Const INFOTIP_X_OFFSET As Integer = 10
    Private _buttonLabelTexts As System.Collections.ArrayList = Nothing
    Private _KeyNames As System.Collections.ArrayList = Nothing
    Private _urlParam As String
    Private _currentTableName As String
    Private _urlParamTextbox As System.Windows.Forms.TextBox
    Private Const CRITERIA_ROW_EDIT_BUTTON_X_POS As Integer = 73
    Private Const CRITERIA_ROW_DELETE_BUTTON_X_POS As Integer = 105
    Private Const CRITERIA_ROW_BUTTON_WIDTH As Integer = 21
    Private Const CRITERIA_ROW_BUTTON_HEIGHT As Integer = 21
    Private Const CRITERIA_LABEL_Y_OFFSET As Integer = 5
    Private Const CRITERIA_ROW_TEXT_X_POS As Integer = 139
    Private Const STARTING_CRITERIA_ROW_Y_POS As Integer = 72
    Private Const CRITERIA_ROW_OFFSET As Integer = 28
    Private Const CRITERIA_ROW_AND_X_OFFSET As Integer = 10
    Private Const CRITERIA_ROW_AND_Y_OFFSET As Integer = 5
    Private Const INITIAL_SELECT_PANEL_HEIGHT As Integer = 74
    Private Const SELECT_PANEL_HEIGHT_INCREMENT As Integer = 36
    Private Const GENNED_SELECT_PANEL_CONTROL_PREFIX As String = "GENNED_"
    Private _noneQueryRowsIndex As Integer
    Private _queryRowIndex As Integer
    Private _QueryDefClauseAdded As Boolean
    Private _UrlParameterClauseAdded As Boolean
    Private _FKClauseAdded As Boolean
    Private _mostRecentTablesForRefresh As String = ""
    Private Const PLEASE_SELECT As String = "<Please Select>"
    ''' <summary>
    ''' Operand kinds kept as plain strings and declared Friend so other code in the assembly can
    ''' share the same spellings.
    ''' </summary>
    Friend Const FIELD_SELECTOR_OPERAND As String = "FieldReference"
    Friend Const CONSTANT_OPERAND As String = "Constant"
    Friend Const FORMULA_OPERAND As String = "Formula"
    Friend Const QUERYSTRING_OPERAND As String = "QueryString"
    Friend Const BUILTIN_FUNCTION_OPERAND As String = "BuiltInFunction"
    Friend Const CUSTOM_FUNCTION_OPERAND As String = "CustomFunction"
    ''' <summary>
    ''' InitializeComponent sets Visible to False, so this panel and its inputs start hidden.
    ''' </summary>
    Friend WithEvents pnlCluster As System.Windows.Forms.Panel
    ''' <summary>
    ''' Lists Year, Quarter, Month, Week and Day in that order; the default drop-down style also
    ''' lets the user type free text.
    ''' </summary>
    Friend WithEvents cbInterval As System.Windows.Forms.ComboBox
    Friend WithEvents tbStartDate As System.Windows.Forms.TextBox
    Friend WithEvents tbPeriodsShows As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Private enableProximityButton As Boolean = True
    Private _currentBindingContext As QueryPanel.BindingType
    Private components As System.ComponentModel.IContainer
    Private _whereClauseTables As System.Collections.Hashtable
    Private _tables As System.Collections.ArrayList

    ''' <summary>
    ''' Raising an event with no handlers does nothing in Visual Basic, so subscribing is optional.
    ''' </summary>
    Public Event ButtonAdded(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ButtonListCleared(ByVal sender As Object, ByVal e As EventArgs)

    Friend Property FKClausesAdded() As Boolean
        Get
            Return _fkClausesAdded
        End Get
        Set(ByVal value As Boolean)
            _fkClausesAdded = value
        End Set
    End Property

    Friend Property CurrentBindingContext() As QueryPanel.BindingType
        Get
            Return _currentBindingContext
        End Get
        Set(ByVal value As QueryPanel.BindingType)
            _currentBindingContext = value
        End Set
    End Property

    ''' <summary>
    ''' InitializeComponent must run first, because every child control is Nothing until it creates
    ''' them.
    ''' </summary>
    Friend Sub New()
        InitializeComponent()
        _fkClausesAdded = False
        ' Each new panel gets its own empty table rather than a shared one.
        WhereClauseTables = New System.Collections.Hashtable()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The disposing check keeps finalization from touching managed objects; components owns
        ' the ToolTip created in InitializeComponent.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Anchored top, left and right, so it widens with the control; it starts at (11, 95) with a
    ''' size of 673 by 66.
    ''' </summary>
    Friend WithEvents pnlWhereClauses As System.Windows.Forms.Panel
    ''' <summary>
    ''' White panel that holds the bold SELECT, FROM and WHERE captions beside the placeholder texts
    ''' for fields and tables.
    ''' </summary>
    Friend WithEvents pnlSelectRecords As System.Windows.Forms.Panel
    Friend WithEvents lblWhere As System.Windows.Forms.Label
    Friend WithEvents lblSelectRecordsTableName As System.Windows.Forms.Label
    Friend WithEvents lblSelectRecordsFromText As System.Windows.Forms.Label
    Friend WithEvents lblRecordOrRecords As System.Windows.Forms.Label
    Friend WithEvents lblSelectRecordsText As System.Windows.Forms.Label
    Friend WithEvents pnlQueryInfo As System.Windows.Forms.Panel
    Friend WithEvents btnRenameQuery As System.Windows.Forms.Button
    Friend WithEvents lblQueryName As System.Windows.Forms.Label
    Friend WithEvents btnVPKPrompt As System.Windows.Forms.Button
    ''' <summary>
    ''' Built with the components container, so Dispose releases it along with the container.
    ''' </summary>
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' Sits at (236, 36), just right of the key button, which spans x 30 to 214.
    ''' </summary>
    Friend WithEvents pbxVPKHelp As System.Windows.Forms.PictureBox

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PageBuilderQueryPanel))
        Me.pnlWhereClauses = New System.Windows.Forms.Panel
        Me.pnlSelectRecords = New System.Windows.Forms.Panel
        Me.lblWhere = New System.Windows.Forms.Label
        Me.lblSelectRecordsTableName = New System.Windows.Forms.Label
        Me.lblSelectRecordsFromText = New System.Windows.Forms.Label
        Me.lblRecordOrRecords = New System.Windows.Forms.Label
        Me.lblSelectRecordsText = New System.Windows.Forms.Label
        Me.pnlQueryInfo = New System.Windows.Forms.Panel
        Me.pbxVPKHelp = New System.Windows.Forms.PictureBox
        Me.btnVPKPrompt = New System.Windows.Forms.Button
        Me.btnRenameQuery = New System.Windows.Forms.Button
        Me.lblQueryName = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlCluster = New System.Windows.Forms.Panel
        Me.cbInterval = New System.Windows.Forms.ComboBox
        Me.tbStartDate = New System.Windows.Forms.TextBox
        Me.tbPeriodsShows = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.pnlSelectRecords.SuspendLayout()
        Me.pnlQueryInfo.SuspendLayout()
        CType(Me.pbxVPKHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCluster.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlWhereClauses
        '
        Me.pnlWhereClauses.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlWhereClauses.Location = New System.Drawing.Point(11, 95)
        Me.pnlWhereClauses.Name = "pnlWhereClauses"
        Me.pnlWhereClauses.Size = New System.Drawing.Size(673, 66)
        Me.pnlWhereClauses.TabIndex = 24
        '
        'pnlSelectRecords
        '
        Me.pnlSelectRecords.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlSelectRecords.BackColor = System.Drawing.Color.White
        Me.pnlSelectRecords.Controls.Add(Me.lblWhere)
        Me.pnlSelectRecords.Controls.Add(Me.lblSelectRecordsTableName)
        Me.pnlSelectRecords.Controls.Add(Me.lblSelectRecordsFromText)
        Me.pnlSelectRecords.Controls.Add(Me.lblRecordOrRecords)
        Me.pnlSelectRecords.Controls.Add(Me.lblSelectRecordsText)
        Me.pnlSelectRecords.Location = New System.Drawing.Point(27, 10)
        Me.pnlSelectRecords.Name = "pnlSelectRecords"
        Me.pnlSelectRecords.Size = New System.Drawing.Size(658, 69)
        Me.pnlSelectRecords.TabIndex = 25
        '
        'lblWhere
        '
        Me.lblWhere.AutoSize = True
        Me.lblWhere.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWhere.Location = New System.Drawing.Point(12, 74)
        Me.lblWhere.Name = "lblWhere"
        Me.lblWhere.Size = New System.Drawing.Size(53, 13)
        Me.lblWhere.TabIndex = 7
        Me.lblWhere.Text = "WHERE"
        Me.lblWhere.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSelectRecordsTableName
        '
        Me.lblSelectRecordsTableName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectRecordsTableName.Location = New System.Drawing.Point(88, 46)
        Me.lblSelectRecordsTableName.Name = "lblSelectRecordsTableName"
        Me.lblSelectRecordsTableName.Size = New System.Drawing.Size(569, 13)
        Me.lblSelectRecordsTableName.TabIndex = 6
        Me.lblSelectRecordsTableName.Text = "<tables>"
        Me.lblSelectRecordsTableName.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblSelectRecordsFromText
        '
        Me.lblSelectRecordsFromText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectRecordsFromText.Location = New System.Drawing.Point(10, 46)
        Me.lblSelectRecordsFromText.Name = "lblSelectRecordsFromText"
        Me.lblSelectRecordsFromText.Size = New System.Drawing.Size(75, 13)
        Me.lblSelectRecordsFromText.TabIndex = 5
        Me.lblSelectRecordsFromText.Text = "FROM"
        Me.lblSelectRecordsFromText.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblRecordOrRecords
        '
        Me.lblRecordOrRecords.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRecordOrRecords.Location = New System.Drawing.Point(88, 17)
        Me.lblRecordOrRecords.Name = "lblRecordOrRecords"
        Me.lblRecordOrRecords.Size = New System.Drawing.Size(569, 13)
        Me.lblRecordOrRecords.TabIndex = 4
        Me.lblRecordOrRecords.Text = "<fields>"
        Me.lblRecordOrRecords.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblSelectRecordsText
        '
        Me.lblSelectRecordsText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectRecordsText.Location = New System.Drawing.Point(10, 17)
        Me.lblSelectRecordsText.Name = "lblSelectRecordsText"
        Me.lblSelectRecordsText.Size = New System.Drawing.Size(75, 13)
        Me.lblSelectRecordsText.TabIndex = 3
        Me.lblSelectRecordsText.Text = "SELECT"
        Me.lblSelectRecordsText.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'pnlQueryInfo
        '
        Me.pnlQueryInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlQueryInfo.Controls.Add(Me.pbxVPKHelp)
        Me.pnlQueryInfo.Controls.Add(Me.btnVPKPrompt)
        Me.pnlQueryInfo.Controls.Add(Me.btnRenameQuery)
        Me.pnlQueryInfo.Controls.Add(Me.lblQueryName)
        Me.pnlQueryInfo.Location = New System.Drawing.Point(11, 168)
        Me.pnlQueryInfo.Name = "pnlQueryInfo"
        Me.pnlQueryInfo.Size = New System.Drawing.Size(675, 67)
        Me.pnlQueryInfo.TabIndex = 26
        '
        'pbxVPKHelp
        '
        Me.pbxVPKHelp.Image = CType(resources.GetObject("pbxVPKHelp.Image"), System.Drawing.Image)
        Me.pbxVPKHelp.Location = New System.Drawing.Point(236, 36)
        Me.pbxVPKHelp.Name = "pbxVPKHelp"
        Me.pbxVPKHelp.Size = New System.Drawing.Size(16, 16)
        Me.pbxVPKHelp.TabIndex = 38
        Me.pbxVPKHelp.TabStop = False
        '
        'btnVPKPrompt
        '
        Me.btnVPKPrompt.AutoSize = True
        Me.btnVPKPrompt.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnVPKPrompt.Location = New System.Drawing.Point(30, 32)
        Me.btnVPKPrompt.Name = "btnVPKPrompt"
        Me.btnVPKPrompt.Size = New System.Drawing.Size(184, 25)
        Me.btnVPKPrompt.TabIndex = 34
        Me.btnVPKPrompt.Text = "Select Virtual Primary &Key..."
        '
        'btnRenameQuery
        '
        Me.btnRenameQuery.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRenameQuery.Location = New System.Drawing.Point(30, 3)
        Me.btnRenameQuery.Name = "btnRenameQuery"
        Me.btnRenameQuery.Size = New System.Drawing.Size(184, 23)
        Me.btnRenameQuery.TabIndex = 32
        Me.btnRenameQuery.Text = "&Rename..."
        '
        'lblQueryName
        '
        Me.lblQueryName.AutoSize = True
        Me.lblQueryName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQueryName.Location = New System.Drawing.Point(229, 7)
        Me.lblQueryName.Name = "lblQueryName"
        Me.lblQueryName.Size = New System.Drawing.Size(73, 13)
        Me.lblQueryName.TabIndex = 31
        Me.lblQueryName.Text = "<queryName>"
        Me.lblQueryName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblQueryName.UseMnemonic = False
        '
        'pnlCluster
        '
        Me.pnlCluster.Controls.Add(Me.cbInterval)
        Me.pnlCluster.Controls.Add(Me.tbStartDate)
        Me.pnlCluster.Controls.Add(Me.tbPeriodsShows)
        Me.pnlCluster.Controls.Add(Me.Label3)
        Me.pnlCluster.Controls.Add(Me.Label2)
        Me.pnlCluster.Controls.Add(Me.Label1)
        Me.pnlCluster.Location = New System.Drawing.Point(11, 241)
        Me.pnlCluster.Name = "pnlCluster"
        Me.pnlCluster.Size = New System.Drawing.Size(675, 100)
        Me.pnlCluster.TabIndex = 27
        Me.pnlCluster.Visible = False
        '
        'cbInterval
        '
        Me.cbInterval.FormattingEnabled = True
        Me.cbInterval.Items.AddRange(New Object() {"Year", "Quarter", "Month", "Week", "Day"})
        Me.cbInterval.Location = New System.Drawing.Point(102, 14)
        Me.cbInterval.Name = "cbInterval"
        Me.cbInterval.Size = New System.Drawing.Size(230, 21)
        Me.cbInterval.TabIndex = 4
        '
        'tbStartDate
        '
        Me.tbStartDate.Location = New System.Drawing.Point(102, 65)
        Me.tbStartDate.Name = "tbStartDate"
        Me.tbStartDate.Size = New System.Drawing.Size(230, 20)
        Me.tbStartDate.TabIndex = 3
        '
        'tbPeriodsShows
        '
        Me.tbPeriodsShows.Location = New System.Drawing.Point(102, 40)
        Me.tbPeriodsShows.Name = "tbPeriodsShows"
        Me.tbPeriodsShows.Size = New System.Drawing.Size(230, 20)
        Me.tbPeriodsShows.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 68)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Start date:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(78, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Periods shows:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Interval:"
        '
        'PageBuilderQueryPanel
        '
        Me.Controls.Add(Me.pnlCluster)
        Me.Controls.Add(Me.pnlSelectRecords)
        Me.Controls.Add(Me.pnlQueryInfo)
        Me.Controls.Add(Me.pnlWhereClauses)
        Me.Name = "PageBuilderQueryPanel"
        Me.Size = New System.Drawing.Size(695, 379)
        Me.pnlSelectRecords.ResumeLayout(False)
        Me.pnlSelectRecords.PerformLayout()
        Me.pnlQueryInfo.ResumeLayout(False)
        Me.pnlQueryInfo.PerformLayout()
        CType(Me.pbxVPKHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCluster.ResumeLayout(False)
        Me.pnlCluster.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
