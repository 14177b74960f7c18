Imports System.Text.RegularExpressions

Namespace DesignerUI
    ''' <summary>
    ''' Reading of formula text in the designer.
    ''' </summary>
    Friend Class FormulaUtils
        ''' <summary>
        ''' True when the formula names the variable: the name stands in it as a whole word (no
        ''' letter, digit, _ or dot before it, no letter, digit or _ after it), outside any quoted
        ''' text. Case is ignored, as in formula names. For example "ds1.Total + 1" names ds1, and
        ''' "Myds1.Total" and a quoted "ds1" do not.
        ''' </summary>
        Friend Shared Function ContainsVariable(ByVal formula As String, ByVal variableName As String) As Boolean
            If String.IsNullOrEmpty(formula) OrElse String.IsNullOrEmpty(variableName) Then Return False
            Dim outsideQuotes As String = Regex.Replace(formula, """[^""]*""", """""")
            Return Regex.IsMatch(outsideQuotes, "(?<![\w.])" & Regex.Escape(variableName) & "(?!\w)", RegexOptions.IgnoreCase)
        End Function
    End Class
End Namespace
