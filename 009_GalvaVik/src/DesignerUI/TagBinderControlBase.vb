Option Explicit On 

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.DesignView
Imports GalvaVik.Designer.DragAndDrop
Imports GalvaVik.Designer.Layout
Imports GalvaVik.Designer.Utility
Imports GalvaVik.Layout
Imports GalvaVik.Licensing
Imports GalvaVik.Shared
Imports System
Imports System.Windows.Forms
Imports System.ComponentModel.Design
Imports ActiproSoftware.SyntaxEditor
Imports ActiproSoftware.SyntaxEditor.Addons

Namespace DesignerUI

    Partial Class TagBinderControlBase

        ''' <summary>
        ''' Declared WithEvents so derived classes can handle the wizard's events with Handles
        ''' clauses. Assigning a new wizard unhooks the old one.
        ''' </summary>
        Protected WithEvents _binder As BindingWizard
        Protected _componentDef As ComponentDefinition
        Protected _currentCompositor As ComponentAttributeGroup
        Protected _currentCompositorName As String
        Protected _currentBindingControl As TagBinderBase

        Friend Sub New()
            MyBase.New()

            InitializeComponent()
        End Sub

        ' Allows derived classes to initialize local private members.  Derived classes
        ' should call this method from within their own Initialize() methods.
        '
        Protected Overridable Sub InitializePrivateMembers()
            ' Parent must already be set and must be a TagBinderBase, or CType throws. These
            ' fields keep what the parent returned at this call and are not refreshed afterwards.
            _binder = CType(Parent, TagBinderBase).Binder
            _componentDef = CType(Parent, TagBinderBase).ComponentDef
            _currentCompositor = CType(Parent, TagBinderBase).CurrentCompositor
            _currentCompositorName = CType(Parent, TagBinderBase).CurrentCompositorName
            _currentBindingControl = CType(Parent, TagBinderBase)
        End Sub

        ' Derived classes should override this method if they need to handle saving
        ' unique data specific to that control.  This method is only called when 
        ' it is needed- -NOT every time the dialog gets closed.  That is, this method
        ' is called only when changes are actually made (for example the user navigates
        ' to another compositor), and the changes need to be stored in the CDF.  It is 
        ' not called while the user is simply stepping through an array and viewing
        ' various fields.
        '
        Friend Overridable Sub SaveBindings()
        End Sub

    End Class

End Namespace
