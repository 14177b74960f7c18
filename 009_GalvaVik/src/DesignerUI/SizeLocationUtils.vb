' Keeps a form's client size, location and window state between openings. SetValues records them
' as the form closes and marks each one as modified. InitializeForm then writes the modified
' values to the form. For any value not yet modified, it reads the form's current value into the
' field instead.
Namespace DesignerUI
    Public Class SizeLocationUtils

        Private _size As System.Drawing.Size
        Private _location As System.Drawing.Point
        Private _windowState As System.Windows.Forms.FormWindowState

        Private _isSizeModified As Boolean
        Private _isLocationModified As Boolean
        Private _isStateModified As Boolean

        Public Function GetSize() As System.Drawing.Size
            ' A zero width or height yields an empty size, which InitializeForm skips, so the form
            ' keeps its designed size.
            If _size.Width = 0 OrElse _size.Height = 0 Then
                Dim size As New System.Drawing.Size(0, 0)
                Return size
            End If

            Return _size
        End Function

        Public Function GetLocation() As System.Drawing.Point
            ' Int32.MinValue marks "no stored location". A coordinate within 10 of it also gives
            ' that marker, e.g. X = Int32.MinValue + 5 returns (MinValue, MinValue).
            If _location.X > Int32.MinValue + 10 AndAlso _location.Y > Int32.MinValue + 10 Then
                Return _location
            End If
            Dim loc As New System.Drawing.Point(Int32.MinValue, Int32.MinValue)
            Return loc
        End Function

        Public Function GetWindowState() As System.Windows.Forms.FormWindowState
            Return _windowState
        End Function

        Public Sub InitializeForm(ByRef f As System.Windows.Forms.Form)
            ' Layout is suspended so the size, position and state changes lay out once, at
            ' ResumeLayout.
            f.SuspendLayout()

            If _isSizeModified Then
                Dim size As System.Drawing.Size = GetSize()

                If size.Height > 0 AndAlso size.Width > 0 Then
                    f.ClientSize = GetSize()
                End If
            Else
                _size = f.ClientSize
            End If

            If _isLocationModified Then
                Dim loc As System.Drawing.Point = GetLocation()

                ' Checking X alone suffices, because GetLocation returns the marker in both
                ' coordinates together.
                If loc.X > Int32.MinValue Then
                    ' Manual start position is needed, or the form's start position setting would
                    ' override Location when shown.
                    f.StartPosition = System.Windows.Forms.FormStartPosition.Manual
                    f.Location = loc
                End If
            Else
                _location = f.Location
            End If

            If _isStateModified Then
                f.WindowState = GetWindowState()
            Else
                _windowState = f.WindowState
            End If

            f.ResumeLayout()

        End Sub

        ''' <summary>
        ''' Records the form's size, position and window state as it closes, so the next
        ''' InitializeForm restores them. A minimized form records nothing; a maximized one only its
        ''' state, keeping the normal size and position from before.
        ''' </summary>
        Public Sub SetValues(ByVal f As System.Windows.Forms.Form)
            If f.WindowState = System.Windows.Forms.FormWindowState.Minimized Then Return
            _windowState = f.WindowState
            _isStateModified = True
            If f.WindowState = System.Windows.Forms.FormWindowState.Normal Then
                _size = f.ClientSize
                _location = f.Location
                _isSizeModified = True
                _isLocationModified = True
            End If
        End Sub

    End Class
End Namespace
