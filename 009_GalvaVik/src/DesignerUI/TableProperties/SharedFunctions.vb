' Sets the current thread's culture to the one named by the session value "DesignerCulture", found
' by name among the system's specific cultures.
Namespace DesignerUI.TableProperties
Public Class SharedFunctions
    ' This function sets the current thread's culture to system culture.
    Friend Shared Sub TurnOnCurrentCulture()
        ' Nothing happens when the names already match; if no specific culture has that name, the
        ' thread culture stays unchanged.
        If Threading.Thread.CurrentThread.CurrentCulture.Name <> CStr(GalvaVik.Designer.SessionState.Item("DesignerCulture")) Then
            Dim cultures() As Globalization.CultureInfo = Globalization.CultureInfo.GetCultures(Globalization.CultureTypes.SpecificCultures)
            Dim curCulture As String = CStr(GalvaVik.Designer.SessionState.Item("DesignerCulture"))
            For Each c As Globalization.CultureInfo In cultures
                Try
                    If c.Name = curCulture Then
                        Threading.Thread.CurrentThread.CurrentCulture = c
                        Exit For
                    End If
                Catch ex As Exception
                    ' swallow exception
                End Try
            Next c
        End If
    End Sub
End Class
End Namespace
