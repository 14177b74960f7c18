' Stand-in for DevComponents.DotNetBar.AdvPropertyGrid, ePropertySort and ePropertyGridHelpType: a
' property grid, the Windows Forms PropertyGrid; the sort and help settings hand on to
' PropertySort and HelpVisible. Its designer code brackets the settings in BeginInit/EndInit.

Namespace DotNetBar

    Public Enum ePropertySort
        NoSort
        Alphabetical
        Categorized
    End Enum

    Public Enum ePropertyGridHelpType
        None
        HelpPanel
    End Enum

    Public Class AdvPropertyGrid
        Inherits PropertyGrid
        Implements System.ComponentModel.ISupportInitialize

        Private _gridLinesColor As Color = SystemColors.InactiveBorder
        Private _searchBoxVisible As Boolean = True

        Public Property GridLinesColor() As Color
            Get
                Return _gridLinesColor
            End Get
            Set(ByVal value As Color)
                _gridLinesColor = value
                LineColor = value
            End Set
        End Property

        Public Property HelpType() As ePropertyGridHelpType
            Get
                Return If(HelpVisible, ePropertyGridHelpType.HelpPanel, ePropertyGridHelpType.None)
            End Get
            Set(ByVal value As ePropertyGridHelpType)
                HelpVisible = value <> ePropertyGridHelpType.None
            End Set
        End Property

        Public Shadows Property PropertySort() As ePropertySort
            Get
                Select Case MyBase.PropertySort
                    Case System.Windows.Forms.PropertySort.Alphabetical : Return ePropertySort.Alphabetical
                    Case System.Windows.Forms.PropertySort.NoSort : Return ePropertySort.NoSort
                    Case Else : Return ePropertySort.Categorized
                End Select
            End Get
            Set(ByVal value As ePropertySort)
                Select Case value
                    Case ePropertySort.Alphabetical : MyBase.PropertySort = System.Windows.Forms.PropertySort.Alphabetical
                    Case ePropertySort.NoSort : MyBase.PropertySort = System.Windows.Forms.PropertySort.NoSort
                    Case Else : MyBase.PropertySort = System.Windows.Forms.PropertySort.Categorized
                End Select
            End Set
        End Property

        ''' <summary>The grid has no search box; the setting is kept.</summary>
        Public Property SearchBoxVisible() As Boolean
            Get
                Return _searchBoxVisible
            End Get
            Set(ByVal value As Boolean)
                _searchBoxVisible = value
            End Set
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

    End Class

End Namespace
