Imports System.Web


Namespace DesignerUI

Friend Class ApplicationWorkArea
    Inherits System.Windows.Forms.UserControl
    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub


    ''' <summary>
    ''' Whenever the panel resizes, the splitter child is docked to fill it, so it follows the
    ''' panel's size.
    ''' </summary>
    Private Sub pnlApplicationWorkArea_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlApplicationWorkArea.Resize

        ' if formula tab splitter exists, set it to fill panel contents. this handles the case if the 
        ' form is resized, the formula tab splitter should fill the entire container, 
        ' and the container should never be resized

        If Me.pnlApplicationWorkArea IsNot Nothing AndAlso Me.pnlApplicationWorkArea.Controls IsNot Nothing Then

            For Each childControl As Control In Me.pnlApplicationWorkArea.Controls

                ' Equals is an exact, case-sensitive match, so a renamed splitter is no longer
                ' docked.
                If childControl IsNot Nothing AndAlso childControl.Name.Equals("DatabasePropertiesDatabaseFormulaTabSplitter") Then

                    Dim controlAnchorStyle As AnchorStyles = childControl.Anchor
                    childControl.Dock = DockStyle.Fill
                End If

            Next

        End If

    End Sub

End Class
End Namespace
