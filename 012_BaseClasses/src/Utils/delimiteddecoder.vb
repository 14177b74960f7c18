' Splits separator-delimited text into rows of string cells, read from a file or from a string.
' The file overload joins the non-blank lines with CRLF and passes the text to the string
' overload, which walks it one character at a time. The two cell readers take the position ByRef
' and leave it on the cell's last consumed character, so the caller's single step lands on the
' next separator or line break. maxColumns is raised to the widest row.
Option Strict On
Imports System
Imports System.Collections
Imports System.IO
Imports System.Text
Imports System.Web.UI.WebControls

Namespace Utils
	Public Class DelimitedDecoder

		' Fields
		Public Const SEPARATOR_COMMA As Char = ","c
		Public Const SEPARATOR_TAB As Char = ControlChars.Tab
		Private separatorChar As Char

		' Constructors
		Public Sub New(ByVal separator As Char)
			Me.separatorChar = separator
		End Sub

		' Methods
		Public Function Decode(ByVal file As FileInfo, ByVal size As Integer, ByRef maxColumns As Integer) As ArrayList
			Dim sr As StreamReader
			Dim line As String
			Dim c As Integer
			Dim buf As String

			c = 0
			buf = ""
			line = ""

			Dim sb As New StringBuilder("")
			sr = file.OpenText()
			' A negative size reads every line; otherwise size counts only lines with
			' non-whitespace text.
			While sr.Peek() > -1 And (c < size Or size < 0)
				line = sr.ReadLine()
				If line.Trim.Length > 0 Then
					sb.Append(line)
					sb.Append(vbCrLf)
					c = c + 1
				End If
			End While

			sr.Close()

			Return Me.Decode(sb.ToString, size, maxColumns)
		End Function
		Public Function Decode(ByVal data As String, ByVal size As Integer, ByRef maxColumns As Integer) As ArrayList
			Dim ret As New ArrayList
			Dim list As New ArrayList
			Dim limit, nextStart, totalLeft, nest As Integer
			Dim firstRow As Boolean = True

			nextStart = 0
			totalLeft = 0
			' limit counts finished rows down from size; a negative size never reaches zero, so
			' all text is read.
			limit = size
			nest = 0
			Do While (nextStart < data.Length And limit <> 0)
				Select Case data.Chars(nextStart)
					Case """"c
						totalLeft = nextStart + 1
						list.Add(Me.GetNextQuotedCell(totalLeft, data))
						nextStart = totalLeft
					Case ControlChars.Lf
					' Rows end on CR and LF is skipped; a last row without CR is added after the loop.
					Case ControlChars.Cr
                        ' A separator just before the line break means a last, empty cell.
                        If nextStart > 0 AndAlso data.Chars(nextStart - 1) = separatorChar Then
                            list.Add("")
                        End If
                        firstRow = False
                        ' maxColumns is ByRef and only raised, so the caller's value acts as a
                        ' floor.
                        If maxColumns < list.Count Then
                            maxColumns = list.Count
                        End If
                        If list.Count > 0 Then
                            Dim cellCount As Integer = 0
                            Dim hasData As Boolean = False
                            While cellCount <= (list.Count - 1)
                                If CType(list.Item(cellCount), String).Length > 0 Then
                                    hasData = True
                                    Exit While
                                End If
                                cellCount += 1
                            End While
                            ' A row of only empty strings is dropped but still uses up one of the
                            ' limit.
                            If hasData Then
                                ret.Add(list)
                            End If
                            list = New ArrayList
                            nest = 1
                            limit -= 1
                        End If
					Case Me.separatorChar
                        ' Adds the empty cell for a field at the start of the text or line, or
                        ' after another separator; a separator as the last character adds nothing.
                        If ((nextStart + 1) < data.Length) Then
                            If (((nextStart = 0) OrElse _
                                (data.Chars((nextStart - 1)) = Me.separatorChar)) _
                                OrElse (data.Chars((nextStart - 1)) = vbCr)) OrElse (data.Chars((nextStart - 1)) = vbLf) Then
                                list.Add("")
                            End If
                        End If
					Case Else
						totalLeft = nextStart
						list.Add(Me.GetNextUnquotedCell(totalLeft, data))
						nextStart = totalLeft
				End Select

				nextStart += 1
				nest -= 1
			Loop
			' A last row without CR is kept, and text with no CR, even an empty string, yields one
			' row.
			If firstRow OrElse list.Count > 0 Then
				If maxColumns < list.Count Then
					maxColumns = list.Count
				End If
				ret.Add(list)
			End If
			Return ret
		End Function
		Private Function GetNextUnquotedCell(ByRef index As Integer, ByVal data As String) As String
			Dim str As String = ""
			Dim end2, sum As Integer
			Dim eol As Boolean = False
			Dim start As Integer = index
			' The cell ends at the next CR or the next separator, whichever comes first, or at the
			' end of the text.
			end2 = data.IndexOf(vbCr, start)
			If end2 < 0 Then
				end2 = data.Length
			End If
			sum = data.IndexOf(Me.separatorChar, start)
			If (((end2 > 0) And (end2 <= sum))) Then
				sum = end2
				eol = True
			End If
			If (sum < 0) Then
				str = data.Substring(start, (end2 - start))
				sum = end2
			Else
				str = data.Substring(start, (sum - start))
			End If
            ' For "ab,c" read from 0 the cell is "ab" and index becomes 1, so the caller's step
            ' lands on the separator.
            index = sum - 1
			Return str
		End Function
		Private Function GetNextQuotedCell(ByRef index As Integer, ByVal data As String) As String
			Dim str As String = ""
			Dim found As Boolean
			Dim pointer As Integer
			Dim start As Integer
			start = (index)
			pointer = start
			found = False

			Do While (found = False)
				pointer = data.IndexOf("""", start)
                ' With no closing quote, the rest of the text, less a final quote, is the cell;
                ' pointer goes three before the end so the step lands on the CR of a trailing
                ' CRLF.
                If pointer < 0 Or pointer >= data.Length - 1 Then
                    If pointer < 0 Then
                        str = (str & data.Substring(start))
                    Else
                        str = (str & data.Substring(start, ((data.Length - 1 - start))))
                    End If
                    pointer = data.Length - vbCrLf.Length - 1
                    found = True
                ElseIf data.Chars(pointer + 1) = """" Then
                        str = (str & data.Substring(start, ((pointer - start) + 1)))
                        start = (pointer + 2)
                    Else
                        str = (str & data.Substring(start, (pointer - start)))
                        found = True
                    End If
			Loop

			index = pointer
			Return str
		End Function

	End Class
End Namespace
