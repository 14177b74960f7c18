' Orders ListItem objects by their Text or their Value using a culture-aware string comparison,
' for sorting methods that take an IComparer(Of ListItem). The constructors fix the direction,
' key, culture and case sensitivity once, and Compare reads them on every call.
Namespace Utils
    Public Class ListItemComparer
        Implements IComparer(Of System.Web.UI.WebControls.ListItem)

        Private _IsAscending As Boolean = True
        Private _SortBy As SortBy
        Private _Culture As System.Globalization.CultureInfo
        Private _ignoreCase As Boolean

        ''' <summary>
        ''' Defaults to the current UI culture and to case-insensitive comparison.
        ''' </summary>
        Public Sub New(ByVal bAscending As Boolean, ByVal sortby As SortBy)
            _IsAscending = bAscending
            _SortBy = sortby
            _Culture = Globalization.CultureInfo.CurrentUICulture
            _ignoreCase = True
        End Sub

        Public Sub New(ByVal bAscending As Boolean, ByVal sortby As SortBy, ByVal culture As System.Globalization.CultureInfo)
            _IsAscending = bAscending
            _SortBy = sortby
            _Culture = culture
            _ignoreCase = True
        End Sub

        Public Sub New(ByVal bAscending As Boolean, ByVal sortby As SortBy, ByVal culture As System.Globalization.CultureInfo, ByVal ignoreCase As Boolean)
            _IsAscending = bAscending
            _SortBy = sortby
            _Culture = culture
            _ignoreCase = ignoreCase
        End Sub

        Public Enum SortBy
            Text
            Value
        End Enum

        Public Function Compare(ByVal x As System.Web.UI.WebControls.ListItem, ByVal y As System.Web.UI.WebControls.ListItem) As Integer Implements System.Collections.Generic.IComparer(Of System.Web.UI.WebControls.ListItem).Compare
            ' If either item is Nothing, the pair counts as equal, so Compare itself raises no
            ' exception.
            If x Is Nothing OrElse y Is Nothing Then
                Return 0
            End If

            If _SortBy = SortBy.Text Then
                If _IsAscending Then
                    Return String.Compare(x.Text, y.Text, _ignoreCase, _Culture)
                Else
                    ' Descending order negates the ascending result. For example, "apple" against
                    ' "Banana" with case ignored gives a negative value ascending and a positive
                    ' one here.
                    Return -String.Compare(x.Text, y.Text, _ignoreCase, _Culture)
                End If
            Else
                ' Any SortBy other than Text compares the Value strings.
                If _IsAscending Then
                    Return String.Compare(x.Value, y.Value, _ignoreCase, _Culture)
                Else
                    Return -String.Compare(x.Value, y.Value, _ignoreCase, _Culture)
                End If
            End If
        End Function
    End Class
End Namespace
