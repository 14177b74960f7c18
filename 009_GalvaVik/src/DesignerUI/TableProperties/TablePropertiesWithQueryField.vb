' Table properties for the property grid, extended with a Query entry in the General category that
' opens a custom editor.
Namespace DesignerUI.TableProperties

    Public Class TablePropertiesWithQueryField
        Inherits TableProperties

        Private Const QUERY_DESCRIPTION As String = "Specifies the SQL query used for the custom query."

        Private _query As Object

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The Editor attribute makes the property grid use TablePropertiesQuery as the UI editor
        ''' for Query, and PropertyOrder gives the property order 1.
        ''' </summary>
        <System.ComponentModel.Editor(GetType(TablePropertiesQuery), GetType(System.Drawing.Design.UITypeEditor)),
         href.Controls.PropGridEx.PropertyOrder(1),
         System.ComponentModel.DisplayName("Query"),
         System.ComponentModel.Category("General"),
         System.ComponentModel.Description(QUERY_DESCRIPTION)>
        Public Property Query() As Object
            Get
                Return "SELECT * FROM ..."
            End Get
            Set(ByVal value As Object)
            End Set
        End Property

    End Class

End Namespace
