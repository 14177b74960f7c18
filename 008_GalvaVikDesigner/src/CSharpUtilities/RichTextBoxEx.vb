Imports System.Drawing
Imports System.Windows.Forms

Namespace Global.GalvaVik.CSharpUtilities.CustomControls

    ''' <summary>
    ''' A rich text box that can hold links of any text: InsertLink writes the text underlined in
    ''' the link colour at the caret, and a click on it raises LinkClicked with that text.
    ''' </summary>
    Public Class RichTextBoxEx
        Inherits RichTextBox

        Private ReadOnly _links As New List(Of KeyValuePair(Of Integer, String))

        Public Sub InsertLink(ByVal text As String)
            Dim start As Integer = Me.SelectionStart
            Me.SelectedText = text
            Me.Select(start, text.Length)
            Me.SelectionColor = Color.Blue
            Me.SelectionFont = New Font(Me.Font, FontStyle.Underline)
            Me.Select(start + text.Length, 0)
            _links.Add(New KeyValuePair(Of Integer, String)(start, text))
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal mevent As MouseEventArgs)
            MyBase.OnMouseUp(mevent)
            If mevent.Button <> MouseButtons.Left Then Return
            Dim index As Integer = Me.GetCharIndexFromPosition(mevent.Location)
            For Each link As KeyValuePair(Of Integer, String) In _links
                If index >= link.Key AndAlso index < link.Key + link.Value.Length Then
                    OnLinkClicked(New LinkClickedEventArgs(link.Value))
                    Return
                End If
            Next
        End Sub
    End Class

End Namespace
