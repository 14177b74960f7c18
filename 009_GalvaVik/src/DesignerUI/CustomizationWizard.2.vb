' Holds shared state for a wizard form in one part of a partial class: project context, a shared
' form instance, the designer session, the component being edited, settings, and old and new name
' values. Every member is a property over a Friend field. The ReadOnly properties have no setter,
' so their values come only from assigning the backing fields directly, not through the property.
' The settable properties store and return values unchanged, with no validation or change
' notification, so the order in which code reads and writes them is up to the callers.
Option Strict Off
Option Explicit On 


Imports GalvaVik.Logging
Imports GalvaVik.Designer
Imports GalvaVik.Designer.AADesignerAppSchema

Namespace DesignerUI
    Friend Class CustomizationWizard
        Inherits System.Windows.Forms.Form

        Friend ReadOnly Property ProjectContext() As WizardProject
            Get
                Return ProjectContextStore
            End Get
        End Property
        Friend ProjectContextStore As WizardProject


        ''' <summary>
        ''' Shared, so there is one value for every form of this type: it returns whatever was last
        ''' put in InstanceStore, or Nothing until something assigns it.
        ''' </summary>
        Friend Shared ReadOnly Property Instance() As CustomizationWizard
            Get
                Return InstanceStore
            End Get
        End Property
        Friend Shared InstanceStore As CustomizationWizard

        Friend Property Session() As DesignerSession
            Get
                Return DesignerStore
            End Get
            Set(ByVal Value As DesignerSession)
                DesignerStore = Value
            End Set
        End Property
        Friend DesignerStore As DesignerSession

        Friend Property CurrentComponent() As GalvaVik.Designer.Cdf.ComponentDefinition
            Get
                Return ComponentStore
            End Get
            Set(ByVal Value As GalvaVik.Designer.Cdf.ComponentDefinition)
                ComponentStore = Value
            End Set
        End Property
        Friend ComponentStore As GalvaVik.Designer.Cdf.ComponentDefinition


        ''' <summary>
        ''' Config and Options are both WizardSettings but use separate fields, so setting Options
        ''' leaves Config unchanged.
        ''' </summary>
        Friend ReadOnly Property Config() As WizardSettings
            Get
                Return ConfigStore
            End Get
        End Property
        Friend ConfigStore As WizardSettings

        Friend ReadOnly Property Identifier() As String
            Get
                Return IdentifierStore
            End Get
        End Property
        Friend IdentifierStore As String


        Friend Property OldName() As String
            Get
                Return OldNameStore
            End Get
            Set(ByVal Value As String)
                OldNameStore = Value
            End Set
        End Property
        ''' <summary>
        ''' Starts as Nothing, while the other three name fields start as empty strings, so a test
        ''' for Nothing and a test for an empty string give different results on a fresh instance.
        ''' </summary>
        Friend OldNameStore As String = Nothing

        Friend Property OldNameValue() As String
            Get
                Return OldNameValueStore
            End Get
            Set(ByVal Value As String)
                OldNameValueStore = Value
            End Set
        End Property
        Friend OldNameValueStore As String = ""

        Friend Property NewName() As String
            Get
                Return NewNameStore
            End Get
            Set(ByVal Value As String)
                NewNameStore = Value
            End Set
        End Property
        Friend NewNameStore As String = ""


        ''' <summary>
        ''' Unlike Config, this property is settable through its setter.
        ''' </summary>
        Friend Property Options() As WizardSettings
            Get
                Return OptionsStore
            End Get
            Set(ByVal Value As WizardSettings)
                OptionsStore = Value
            End Set
        End Property
        Friend OptionsStore As WizardSettings


        Friend Property NewNameValue() As String
            Get
                Return NewNameValueStore
            End Get
            Set(ByVal Value As String)
                NewNameValueStore = Value
            End Set
        End Property
        Friend NewNameValueStore As String = ""

    End Class
End Namespace
