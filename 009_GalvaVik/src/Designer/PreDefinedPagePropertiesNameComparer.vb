' Orders PreDefinedPageProperties items for display. Pages of the same TableType sort by table
' name, ignoring case, and a view sorts after a page of another type. Within one table, a page
' whose RedirectURL ends in Table.aspx comes first.
Imports System.Collections
Imports Microsoft.VisualBasic


Namespace Designer

	Friend Class PreDefinedPagePropertiesNameComparer
        Implements IComparer

        ''' <summary>
        ''' For example, two pages for table ORDERS, one redirecting to OrdersTable.aspx and one
        ''' not, return -1 with the Table.aspx page as x. Both arguments must be
        ''' PreDefinedPageProperties with non-null TableName and RedirectURL, or the cast or the
        ''' upper-casing throws.
        ''' </summary>
        Friend Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

            Dim PreDefinedPage1 As PreDefinedPageProperties = CType(x, PreDefinedPageProperties)
            Dim PreDefinedPage2 As PreDefinedPageProperties = CType(y, PreDefinedPageProperties)

            If PreDefinedPage1.TableType = PreDefinedPage2.TableType Then
                If PreDefinedPage1.TableName.ToUpperInvariant = PreDefinedPage2.TableName.ToUpperInvariant Then
                    ' make sure we show everyone the Table.aspx
                    Dim p1ViewTbl As Boolean = PreDefinedPage1.RedirectURL.ToUpperInvariant.EndsWith("Table.aspx".ToUpperInvariant)
                    Dim p2ViewTbl As Boolean = PreDefinedPage2.RedirectURL.ToUpperInvariant.EndsWith("Table.aspx".ToUpperInvariant)

                    If p1ViewTbl AndAlso Not p2ViewTbl Then
                        Return -1
                    ElseIf Not p1ViewTbl AndAlso p2ViewTbl Then
                        Return 1
                    End If

                    ' otherwise sort by name
                    Return String.Compare(PreDefinedPage1.TableName, PreDefinedPage2.TableName, StringComparison.InvariantCultureIgnoreCase)
                Else
                    Return String.Compare(PreDefinedPage1.TableName, PreDefinedPage2.TableName, StringComparison.InvariantCultureIgnoreCase)
                End If

            ElseIf PreDefinedPage1.TableType = Definition.TABLETYPES.VIEW Then
                Return 1
            Else
                Return -1
            End If

        End Function

	End Class

End Namespace 'GalvaVik.Designer
