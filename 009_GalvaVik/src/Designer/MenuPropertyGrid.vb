' Exposes one string setting, the menu orientation, to a design-time property grid. The attributes
' on Orientaion supply its description, category, display name and default. They also attach the
' nested StringConverter, which turns the grid entry into a drop-down offering "Horizontal" and
' "Vertical".
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.ComponentModel.Design

Namespace Designer
    Public Class MenuPropertyGrid

        Const ORIENTATION_HELP As String = "Select the orientation for the menu."

        ''' <summary>
        ''' Starts empty to match DefaultValue(""), so the grid treats an unset orientation as the
        ''' default value and not as a change.
        ''' </summary>
        Private _orientaion As String = ""

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Orientaion for menu item add to the menu.
        ''' </summary>
        ''' 
        <System.ComponentModel.Description(ORIENTATION_HELP), _
        System.ComponentModel.DefaultValue(""), _
         System.ComponentModel.TypeConverterAttribute(GetType(OrienationPropertyUITypeEditor)), _
         System.ComponentModel.Category("Menu Item Properties"), _
         System.ComponentModel.DisplayName("Orientation")> _
         Public Property Orientaion() As String
            Get
                Return Me._orientaion
            End Get
            Set(ByVal ovalue As [String])
                Me._orientaion = ovalue
            End Set
        End Property


        ''' <summary>
        ''' Private nesting is enough here because the TypeConverterAttribute inside
        ''' MenuPropertyGrid refers to it directly with GetType.
        ''' </summary>
        Private Class OrienationPropertyUITypeEditor
            Inherits StringConverter

            Public Sub New()
            End Sub

            Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
                ' This method determines if the Design-time property editor
                ' has a drop-down list.
                Return True
            End Function

            ''' <summary>
            ''' True makes the grid's drop-down the only way to pick a value, so the user cannot
            ''' type other text. The Set accessor does no check of its own, so code can still assign
            ''' any string.
            ''' </summary>
            Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
                ' This method populates the drop-down list.

                Dim lists As String() = {"Horizontal", "Vertical"}
                ' A new collection is built on each call, and the array order is the order shown
                ' in the drop-down.
                Return (New StandardValuesCollection(lists))

            End Function 'GetStandardValues
        End Class

    End Class
End Namespace
