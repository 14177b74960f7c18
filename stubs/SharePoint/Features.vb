' Stand-in for Microsoft.SharePoint feature types (SPFeatureReceiver, SPFeatureReceiverProperties,
' SPFeature, SPFeatureDefinition): the host that activates a feature builds these and calls the receiver.
Imports System.Collections.ObjectModel

Namespace Microsoft.SharePoint

    Public MustInherit Class SPFeatureReceiver
        Public MustOverride Sub FeatureActivated(ByVal properties As SPFeatureReceiverProperties)
        Public MustOverride Sub FeatureDeactivating(ByVal properties As SPFeatureReceiverProperties)
        Public MustOverride Sub FeatureInstalled(ByVal properties As SPFeatureReceiverProperties)
        Public MustOverride Sub FeatureUninstalling(ByVal properties As SPFeatureReceiverProperties)
    End Class

    Public Class SPFeatureDefinition
        Public Sub New(ByVal displayName As String)
            Me.DisplayName = displayName
        End Sub
        Public ReadOnly Property DisplayName As String
    End Class

    ''' <summary>A feature activated on a scope: Parent is the SPWeb, SPSite, SPWebApplication, SPWebService or SPFarm.</summary>
    Public Class SPFeature
        Public Sub New(ByVal definition As SPFeatureDefinition, ByVal parent As Object)
            Me.Definition = definition
            Me.Parent = parent
        End Sub
        Public ReadOnly Property Definition As SPFeatureDefinition
        Public ReadOnly Property Parent As Object
    End Class

    Public Class SPFeatureCollection
        Inherits Collection(Of SPFeature)
    End Class

    Public Class SPFeatureReceiverProperties
        Public Sub New(ByVal feature As SPFeature)
            Me.Feature = feature
        End Sub
        Public ReadOnly Property Feature As SPFeature
        Public ReadOnly Property Definition As SPFeatureDefinition
            Get
                Return Feature.Definition
            End Get
        End Property
    End Class

End Namespace
