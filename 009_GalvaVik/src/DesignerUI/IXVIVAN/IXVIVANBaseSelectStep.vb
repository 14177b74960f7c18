Namespace DesignerUI.IXVIVAN
''' <summary>
''' Base of the Batch Wizard's action steps. A step keeps its choices until Finish, when
''' BatchMeisterWizard calls SaveData and then rebuilds or refreshes the tree as the steps ask.
''' </summary>
Public MustInherit Class IXVIVANBaseSelectStep
    Inherits TSWizards.BaseStep

    Protected _ShouldRebuildNow As Boolean
    Protected _ShouldRefreshTree As Boolean

    Friend ReadOnly Property ShouldRebuildNow() As Boolean
        Get
            Return _ShouldRebuildNow
        End Get
    End Property

    Friend ReadOnly Property ShouldRefreshTree() As Boolean
        Get
            Return _ShouldRefreshTree
        End Get
    End Property

    ''' <summary>
    ''' Applies the step's changes to the application's files.
    ''' </summary>
    Friend MustOverride Sub SaveData()

End Class
End Namespace
