' Holds a ForeignKey together with a CausesNoProblems flag; the class only stores these two values
' through plain read-write properties and acts on neither itself.
#Region "Imports statements"

Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Design
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI
Imports CustomDataGridView
Imports BaseClasses.Utils

#End Region  ' Imports

Namespace DesignerUI

    Friend Class AddOneToManyEvent

        ''' <summary>
        ''' Defaults to False until a caller sets it.
        ''' </summary>
        Private _CausesNoProblems As Boolean
        Private _FK As ForeignKey

        Friend Property CausesNoProblems() As Boolean
            Get
                Return Me._CausesNoProblems
            End Get

            Set(ByVal Value As Boolean)
                Me._CausesNoProblems = Value
            End Set
        End Property

        Friend Property FK() As ForeignKey
            Get
                Return Me._FK
            End Get

            Set(ByVal Value As ForeignKey)
                Me._FK = Value
            End Set
        End Property

    End Class

End Namespace
