' Supplies the attribute name, formula name and empty default that the inherited formula panel
' works with, plus a helper that strips one delimiter character from either end of a formula.
Namespace DesignerUI
<Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Friend Class DatabaseFormulaPanel
    Inherits GenericDatabaseFormulaPanel

    Public Overrides ReadOnly Property ApplyAttributeName() As String
        Get
            Return "InternalUse:ApplySaveToField"
        End Get
    End Property

    Public Overrides ReadOnly Property FormulaName() As String
        Get
            Return "InternalUse:SaveToFieldFormula"
        End Get
    End Property

    'no need for a default save to field formula - leave it blank
    Public Overrides ReadOnly Property DefaultFormulaValue() As String
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Trims, drops a single ch from the start (begin True) or the end, then trims again. For
    ''' example, "  (a+b) " with "(" becomes "(a+b)", then "a+b)". Only one occurrence is removed,
    ''' so "((x" gives "(x". A Nothing formula throws at the first Trim.
    ''' </summary>
    Public Shared Function RemoveChar(ByVal formula As String, ByVal ch As Char, _
       Optional ByVal begin As Boolean = True) As String

        formula = formula.Trim
        If begin Then
            If formula.StartsWith(ch) Then
                formula = formula.Substring(1)
            End If
        Else
            If formula.EndsWith(ch) Then
                formula = formula.Substring(0, formula.Length - 1)
            End If
        End If
        formula = formula.Trim
        Return formula
    End Function

End Class
End Namespace
