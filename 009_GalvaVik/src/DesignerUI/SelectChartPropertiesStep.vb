' Provides a chart option record and a wizard step that lets the user edit a chart's special
' properties. The step's constructor binds the passed properties object to a property grid. Edits
' made in the grid therefore change that object directly rather than a copy held by the step.
Imports TSWizards
Namespace DesignerUI

    Public Class ChartType

        Private _Checked As Boolean, _ChartName As String, _Enable As Boolean

        Public Property Checked() As Boolean
            Get
                Return Me._Checked
            End Get
            Set(ByVal value As Boolean)
                Me._Checked = value
            End Set
        End Property

        Public Property ChartName() As String
            Get
                Return _ChartName
            End Get
            Set(ByVal value As String)
                _ChartName = value
            End Set
        End Property

        Public ReadOnly Property ThemeImageURL() As String
            Get
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' Checked and ChartName are set through their property setters, while enable is written
        ''' straight to the field because ShouldEnable has no setter.
        ''' </summary>
        Public Sub New(ByVal checked As Boolean, ByVal themeName As String, ByVal enable As Boolean, ByVal edition As String)
            Me.Checked = checked
            Me.ChartName = themeName
            Me._Enable = enable
        End Sub

        Public ReadOnly Property ShouldEnable() As Boolean
            Get
                Return _Enable
            End Get
        End Property
    End Class

    Partial Public Class SelectChartPropertiesStep
        Inherits BaseStep
        ''' <summary>
        ''' Starts True, so Valid reports the step as valid unless something assigns this field.
        ''' </summary>
        Private _Valid As Boolean = True
        Private _errorMsg As String = ""

        Friend Sub New(ByRef chartProperties As SpecialChartProperties)
            Me.StepDescription = "Select properties for a chart"
            InitializeComponent()
            'Visual Studio does not allow you
            'to modify the stepDescription, so remove it for now.
            Me.Controls.Remove(Me.pnlStepDescription)
            Me.ChartsPropertyGrid.SelectedObject = chartProperties
            ' Fixes the grid width at 890 pixels while keeping the height the designer gave it.
            Me.ChartsPropertyGrid.Size = New System.Drawing.Size(890, ChartsPropertyGrid.Height)
        End Sub

        Public ReadOnly Property ErrorMsg() As String
            Get
                Return Me._errorMsg
            End Get
        End Property

        Public ReadOnly Property Valid() As Boolean
            Get
                Return Me._Valid
            End Get
        End Property

        Public Sub ChartPropertiesDialog_Shown( _
         ByVal sender As Object, _
         ByVal e As ShowStepEventArgs)

        End Sub

        Public Sub NameSelectionDialog_Shown( _
         ByVal sender As Object, _
         ByVal e As ShowStepEventArgs)

        End Sub

        Friend Sub SaveSettings()

        End Sub

        Private Sub UpdateExample()

        End Sub

        Private Sub DeploymentTypeStep_InitializeStep( _
         ByVal sender As Object, _
         ByVal e As System.EventArgs) Handles Me.InitializeStep
            Me.UpdateExample()
        End Sub

        ''' <summary>
        ''' No Handles clause, so this runs only if attached with AddHandler.
        ''' </summary>
        Private Sub tbxFuncName_TextChanged( _
         ByVal sender As Object, _
         ByVal e As System.EventArgs)
            UpdateExample()
        End Sub
    End Class
End Namespace
