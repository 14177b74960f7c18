Namespace DesignerUI

    ''' <summary>
    ''' Lets the child form report an add or remove of tables, and lets the parent cancel it.
    ''' </summary>
    Friend Class TablesSelectionEventsArgs
        Inherits EventArgs

        'this flag will be populated by the calling method to tell the child form whether to proceed with action or not
        Private _Cancel As Boolean = False
        Friend Property Cancel() As Boolean
            Get
                Return _Cancel
            End Get
            Set(ByVal value As Boolean)
                _Cancel = value
            End Set
        End Property

        'this will be populated by the child method to specify whether this is a add or an remove event
        Private _Action As ChangeAction = ChangeAction.Add
        ''' <summary>
        ''' Defaults to Add when the child does not set it.
        ''' </summary>
        Friend Property Action() As ChangeAction
            Get
                Return _Action
            End Get
            Set(ByVal value As ChangeAction)
                _Action = value
            End Set
        End Property

        'this will be populated by the child method to specify the table(s) to be added or removed
        Private _Tables As New ArrayList(5)
        ''' <summary>
        ''' The list itself is read-only as a reference only. Callers fill it directly, and it
        ''' starts empty.
        ''' </summary>
        Friend ReadOnly Property Tables() As ArrayList
            Get
                Return _Tables
            End Get
        End Property

        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Public Enum ChangeAction
            Add
            Remove
        End Enum

    End Class
End Namespace
