' Lets the user pick a chain of table joins from the current table to the payload's target table,
' shown across four side-by-side panels with one panel per position in the chain. The constructor
' sorts the payload's join lists. When the form is shown, InitializeDiagrams cleans each list with
' ProcessJoins, drops duplicates, and places one TableDiagram per table in the panel for its
' position, each diagram holding one button per key field. A button click filters the join lists
' that pass through that field and raises JoinsSelected. That event's handler narrows every panel,
' draws the connecting lines and, where a panel is left with a single enabled button, clicks it,
' repeating until a list ends. The current hop index _SelectedJoin reaches every diagram through a
' delegate, and the chosen lists are read back through SelectedOriginalJoinList and
' SelectedModifiedJoinList.
Namespace DesignerUI
Partial Friend Class JoinsSelectionDialog
    Inherits System.Windows.Forms.Form

#Region " Private Member Variables "
    Private _Payload As BlockEditor.SumsAndCountsPayload
    ''' <summary>
    ''' Join lists keyed by their position in _Payload.Joins. InitializeDiagrams fills it with
    ''' ProcessJoins output; once a path ends it is replaced by the clicked diagram's filtered table
    ''' without the chosen list, and btnMore_Click then reuses that remainder.
    ''' </summary>
    Private _JLHT As Hashtable
    Private _CurrentTablename As String
    Private _FromTableHT As Hashtable
    Private _ToTableHT As Hashtable
    Private _FromIDHT As Hashtable
    Private _PathHT As Hashtable
    ''' <summary>
    ''' Maps a table name to a Hashtable holding "PK" (primary columns) and "Keys" (join fields plus
    ''' primary columns). UpdateTableKeys fills it and TableDiagram.CreateControl reads it to decide
    ''' which buttons a diagram gets.
    ''' </summary>
    Private _TableKeys As Hashtable
    ''' <summary>
    ''' Index of the hop being chosen; panels _SelectedJoin and _SelectedJoin + 1 hold its source
    ''' and destination tables, and diagrams read it through GetRadioSelection.
    ''' </summary>
    Private _SelectedJoin As Integer = 0
    ''' <summary>
    ''' Table names enabled in panels to the right of the clicked column during one
    ''' HandleJoinsSelected pass, so a table enabled in one such panel is disabled where it appears
    ''' again in a later panel.
    ''' </summary>
    Private _ActiveDiagrams As List(Of String)
    Private _SelectedOriginalJoinList As List(Of BlockEditor.Join)
    Private _SelectedModifiedJoinList As List(Of BlockEditor.Join)
    Private Const _PleaseSelect As String = "--Please Select--"
    Private Const _EQ As String = " = "
    Private Const _AND As String = " AND "
    ''' <summary>
    ''' Label texts that SelectPanel writes over the left or the right panel of the current hop.
    ''' </summary>
    Private Const _SelectSource As String = "Select starting field"
    Private Const _SelectDest As String = "Select ending field"
    Private _PanelColor As System.Drawing.Color = System.Drawing.SystemColors.Control
    Private _panelSelectedColor As System.Drawing.Color = System.Drawing.SystemColors.ControlLightLight

    ''' <summary>
    ''' 15 + 150 gives the 165 that Initialize passes to PanelDrawing as the diagram's right edge,
    ''' where outgoing lines start.
    ''' </summary>
    Public Const DiagramWidth As Integer = 150
    Public Const PanelWidth As Integer = 175
    Public Const DiagramIdent As Integer = 15

    ''' <summary>
    ''' Holds the connector lines of one panel: a left line entering a diagram button from the
    ''' previous panel and a right line leaving a button toward the next panel. All values are
    ''' panel-relative y coordinates, and -1 hides a line.
    ''' </summary>
    Private Class PanelDrawing
        Private _DiagramLeftIdent As Integer = -1
        Private _DiagramRightIdent As Integer = -1
        Private _StartLeft As Integer = -1
        Private _StartRight As Integer = -1
        Private _EndLeft As Integer = -1
        Private _PanelWidth As Integer = -1
        Private _ArrowAtTheEnd As Boolean = False
        Private _LeftColor As Color
        Private _RightColor As Color
        Private _LeftPen As Pen
        Private _RightPen As Pen
        Private _ArrowPen As Pen
        Private _brush As SolidBrush

        Public Property StartLeft() As Integer
            Get
                Return _StartLeft
            End Get
            Set(ByVal value As Integer)
                _StartLeft = value
            End Set
        End Property

        Public Property StartRight() As Integer
            Get
                Return _StartRight
            End Get
            Set(ByVal value As Integer)
                _StartRight = value
            End Set
        End Property

        Public Property EndLeft() As Integer
            Get
                Return _EndLeft
            End Get
            Set(ByVal value As Integer)
                _EndLeft = value
            End Set
        End Property

        Public Property DiagramLeftIdent() As Integer
            Get
                Return _DiagramLeftIdent
            End Get
            Set(ByVal value As Integer)
                _DiagramLeftIdent = value
            End Set
        End Property

        Public Property DiagramRightIdent() As Integer
            Get
                Return _DiagramRightIdent
            End Get
            Set(ByVal value As Integer)
                _DiagramRightIdent = value
            End Set
        End Property

        Public Property PanelWidth() As Integer
            Get
                Return _PanelWidth
            End Get
            Set(ByVal value As Integer)
                _PanelWidth = value
            End Set
        End Property

        Public Property ArrowAtTheEnd() As Boolean
            Get
                Return _ArrowAtTheEnd
            End Get
            Set(ByVal value As Boolean)
                _ArrowAtTheEnd = value
            End Set
        End Property

        ''' <summary>
        ''' The left pen takes the left color, while the right line, the arrow outline and the arrow
        ''' fill take the right color, so each line matches the hop it belongs to.
        ''' </summary>
        Private Sub InitializeGraphics()
            _LeftPen = New Pen(_LeftColor, 4)
            _RightPen = New Pen(_RightColor, 4)
            _ArrowPen = New Pen(_RightColor, 1)
            _brush = New SolidBrush(_RightColor)
        End Sub

        ''' <summary>
        ''' -1 draws nothing. The left line runs from the panel's left edge at StartLeft to the
        ''' diagram at EndLeft; the right line runs from the diagram at StartRight to the panel's
        ''' right edge and ends in an arrow head while ArrowAtTheEnd is set.
        ''' </summary>
        Friend Sub Draw(ByVal g As Graphics)
            If _StartLeft >= 0 AndAlso _EndLeft >= 0 Then
                ' The left line steps horizontally at StartLeft to half the inset, runs vertically
                ' to EndLeft, then goes horizontally into the diagram; with an inset of 15, the
                ' bend is at x = 7.
                Dim middle As Integer = _DiagramLeftIdent \ 2
                g.DrawLines(_LeftPen, New Point() {New Point(0, _StartLeft), New Point(middle, _StartLeft), New Point(middle, _EndLeft), New Point(_DiagramLeftIdent, _EndLeft)})
            End If
            If _StartRight >= 0 Then
                g.DrawLine(_RightPen, _DiagramRightIdent, _StartRight, _PanelWidth, _StartRight)
                If _ArrowAtTheEnd Then
                    ' The arrow head is a triangle 8 pixels deep and 10 pixels tall, with its tip
                    ' one pixel inside the right edge; with a width of 175, the tip is at x = 174.
                    Dim head As Point() = {New Point(_PanelWidth - 8, _StartRight - 5), New Point(_PanelWidth - 1, _StartRight), New Point(_PanelWidth - 8, _StartRight + 5)}
                    g.FillPolygon(_brush, head)
                    g.DrawPolygon(_ArrowPen, head)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Pens and the brush are built once here, so the colors passed in stay fixed for the
        ''' object's lifetime.
        ''' </summary>
        Public Sub New(ByVal diagramLeftIdent As Integer, _
            ByVal diagramRightIdent As Integer, _
            ByVal panelWidth As Integer, _
            ByVal leftColor As Color, ByVal rightColor As Color)
            _DiagramLeftIdent = diagramLeftIdent
            _DiagramRightIdent = diagramRightIdent
            _PanelWidth = panelWidth
            _LeftColor = leftColor
            _RightColor = rightColor
            InitializeGraphics()
        End Sub
    End Class

    ''' <summary>
    ''' Orders join lists by length first, so shorter paths sort earlier, then compares them join by
    ''' join. A join and the same join stored in the opposite direction compare as equal, which lets
    ''' EliminateDuplicateJoinLists drop reversed copies.
    ''' </summary>
    Private Class JoinListComparer
        Implements System.Collections.Generic.IComparer(Of List(Of BlockEditor.Join))
        Public Function Compare(ByVal x As System.Collections.Generic.List(Of BlockEditor.Join), ByVal y As System.Collections.Generic.List(Of BlockEditor.Join)) As Integer _
            Implements System.Collections.Generic.IComparer(Of System.Collections.Generic.List(Of BlockEditor.Join)).Compare
            If (x.Count < y.Count) Then
                Return -1
            ElseIf (x.Count > y.Count) Then
                Return 1
            End If
            ' Joins are compared crosswise when x's join is y's join reversed. For example, [A.a
            ' -> B.b] against [B.b -> A.a] finds x.To = y.From, then A = A, b = b and a = a, so
            ' the loop moves on and the two lists compare as 0.
            For i As Integer = 0 To x.Count - 1
                If x.Item(i).FromTable.TableName = y.Item(i).FromTable.TableName Then
                    If x.Item(i).ToTable.TableName <> y.Item(i).ToTable.TableName Then
                        Return String.Compare(x.Item(i).ToTable.TableName, y.Item(i).ToTable.TableName)
                    ElseIf x.Item(i).FromField <> y.Item(i).FromField Then
                        Return String.Compare(x.Item(i).FromField, y.Item(i).FromField)
                    ElseIf x.Item(i).ToField <> y.Item(i).ToField Then
                        Return String.Compare(x.Item(i).ToField, y.Item(i).ToField)
                    End If
                ElseIf x.Item(i).ToTable.TableName = y.Item(i).FromTable.TableName Then
                    If x.Item(i).FromTable.TableName <> y.Item(i).ToTable.TableName Then
                        Return String.Compare(x.Item(i).FromTable.TableName, y.Item(i).ToTable.TableName)
                    ElseIf x.Item(i).ToField <> y.Item(i).FromField Then
                        Return String.Compare(x.Item(i).ToField, y.Item(i).FromField)
                    ElseIf x.Item(i).FromField <> y.Item(i).ToField Then
                        Return String.Compare(x.Item(i).FromField, y.Item(i).ToField)
                    End If
                ElseIf x.Item(i).FromTable.TableName = y.Item(i).ToTable.TableName Then
                    If x.Item(i).ToTable.TableName <> y.Item(i).FromTable.TableName Then
                        Return String.Compare(x.Item(i).ToTable.TableName, y.Item(i).FromTable.TableName)
                    ElseIf x.Item(i).FromField <> y.Item(i).ToField Then
                        Return String.Compare(x.Item(i).FromField, y.Item(i).ToField)
                    ElseIf x.Item(i).ToField <> y.Item(i).FromField Then
                        Return String.Compare(x.Item(i).ToField, y.Item(i).FromField)
                    End If
                Else
                    ' The two joins share no table in either direction, so the order falls to the
                    ' from-table names.
                    Return String.Compare(x.Item(i).FromTable.TableName, y.Item(i).FromTable.TableName)
                End If
            Next
            ' Same length, and every join matched either directly or reversed.
            Return 0
        End Function
    End Class

    ''' <summary>
    ''' A bordered panel for one table at one chain position, holding a title label and one button
    ''' per key field. Each button carries a Hashtable from join number to join list, which drives
    ''' filtering both when buttons are clicked and when selections elsewhere narrow the choices.
    ''' </summary>
    Private Class TableDiagram
        Inherits Panel
        'Private Member Variables
        Private _Table As GalvaVik.Designer.SchemaManagement.XmlTableDefinition
        ''' <summary>
        ''' _PK starts as the table's primary columns and is replaced in CreateControl by the "PK"
        ''' list from the table-keys hashtable; _FK holds the "Keys" entries not found in _PK.
        ''' </summary>
        Private _PK As List(Of String)
        Private _FK As List(Of String)
        ''' <summary>
        ''' Join lists passing through this table at this diagram's position, keyed by join number;
        ''' ProcessJoinsSelected removes entries that drop out.
        ''' </summary>
        Private _JLHT As Hashtable
        ''' <summary>
        ''' Map each button to a Hashtable of join number to join list: one map for the
        ''' primary-column buttons and one for the other key buttons.
        ''' </summary>
        Private _PKButtons As Hashtable
        Private _FKButtons As Hashtable
        Private _FirstColor As Color = Color.Aqua
        Private _SecondColor As Color
        Private _ThirdColor As Color
        Private _SelectingColor As Color
        ''' <summary>
        ''' Column index 0-3 of this diagram. It equals the index of the join whose source is this
        ''' table and is one more than the index of the join whose destination is this table.
        ''' </summary>
        Private _TableOrder As Integer
        ''' <summary>
        ''' Callbacks into the dialog: one reads the current hop index into _Selection, the other
        ''' raises the dialog's JoinsSelected event.
        ''' </summary>
        Private _GetJoinSelection As GetRadioSelectionDelegate
        Private _RaiseJoinsSelected As RaiseJoinsSelectedDelegate
        ''' <summary>
        ''' Copy of the dialog's _SelectedJoin, refreshed through _GetJoinSelection at the start of
        ''' each method that reads it.
        ''' </summary>
        Private _Selection As Integer

        Public Sub New(ByVal table As GalvaVik.Designer.SchemaManagement.XmlTableDefinition, getJoinSelection As GetRadioSelectionDelegate, raiseJoinsSelected As RaiseJoinsSelectedDelegate, fColor As Color, sColor As Color, tColor As Color)
            _Table = table
            _JLHT = New Hashtable
            _PK = New List(Of String)
            _FK = New List(Of String)
            _PKButtons = New Hashtable
            _FKButtons = New Hashtable
            _FirstColor = fColor
            _SecondColor = sColor
            _ThirdColor = tColor
            _GetJoinSelection = getJoinSelection
            _RaiseJoinsSelected = raiseJoinsSelected
            If _Table.HasPrimayKey() Then
                For Each name As String In _Table.GetPrimaryColumns
                    _PK.Add(name)
                Next
            End If
        End Sub

        Public ReadOnly Property TableName() As String
            Get
                Return _Table.TableName
            End Get
        End Property

        Public Property TableOrder() As Integer
            Get
                Return _TableOrder
            End Get
            Set(value As Integer)
                _TableOrder = value
            End Set
        End Property

        Public Sub AddJoinList(ByVal jl As List(Of BlockEditor.Join), ByVal joinNumber As Integer)
            ' The destination of one join and the source of the next are the same diagram, so a
            ' list can arrive here twice with the same number; only the first arrival is kept.
            If _JLHT.ContainsKey(joinNumber) Then
                Return
            End If
            _JLHT.Add(joinNumber, jl)
        End Sub

        ''' <summary>
        ''' Attaches one join list to the buttons whose fields it uses at this position: the
        ''' FromField of the join at _TableOrder (this table starts that hop) and the ToField of the
        ''' join at _TableOrder - 1 (this table ends the previous hop). Buttons are matched by
        ''' exact, case-sensitive text, primary buttons first; a field that matches no button leaves
        ''' the list unattached.
        ''' </summary>
        Private Sub AddJoinListToButtons(ByVal de As DictionaryEntry)
            If IsNothing(de) Then
                Return
            End If
            Dim jl As List(Of BlockEditor.Join) = CType(de.Value, List(Of BlockEditor.Join))
            Dim joinNumber As Integer = de.Key
            ' Example: a two-join list in the diagram with _TableOrder 1 attaches join 1's
            ' FromField and join 0's ToField; with _TableOrder 2 it attaches only join 1's
            ' ToField, because index 2 is out of range.
            If jl.Count > _TableOrder Then
                Dim j As BlockEditor.Join = jl.Item(_TableOrder)
                Dim found As Boolean = False
                Dim dictEntry As IDictionaryEnumerator = _PKButtons.GetEnumerator
                While dictEntry.MoveNext
                    If CType(dictEntry.Key, Button).Text.Equals(j.FromField) Then
                        found = True
                        If Not CType(dictEntry.Value, Hashtable).ContainsKey(joinNumber) Then
                            CType(dictEntry.Value, Hashtable).Add(joinNumber, jl)
                        End If
                        Exit While
                    End If
                End While
                If Not found Then
                    dictEntry = _FKButtons.GetEnumerator
                    While dictEntry.MoveNext
                        If CType(dictEntry.Key, Button).Text.Equals(j.FromField) Then
                            found = True
                            If Not CType(dictEntry.Value, Hashtable).ContainsKey(joinNumber) Then
                                CType(dictEntry.Value, Hashtable).Add(joinNumber, jl)
                            End If
                            Exit While
                        End If
                    End While
                End If
            End If
            ' The second condition stops the first column, which has no incoming hop, from reading
            ' index -1.
            If jl.Count > (_TableOrder - 1) AndAlso _TableOrder > 0 Then
                Dim j As BlockEditor.Join = jl.Item(_TableOrder - 1)
                Dim found As Boolean = False
                Dim dictEntry As IDictionaryEnumerator = _PKButtons.GetEnumerator
                While dictEntry.MoveNext
                    If CType(dictEntry.Key, Button).Text.Equals(j.ToField) Then
                        found = True
                        If Not CType(dictEntry.Value, Hashtable).ContainsKey(joinNumber) Then
                            CType(dictEntry.Value, Hashtable).Add(joinNumber, jl)
                        End If
                        Exit While
                    End If
                End While
                If Not found Then
                    dictEntry = _FKButtons.GetEnumerator
                    While dictEntry.MoveNext
                        If CType(dictEntry.Key, Button).Text.Equals(j.ToField) Then
                            found = True
                            If Not CType(dictEntry.Value, Hashtable).ContainsKey(joinNumber) Then
                                CType(dictEntry.Value, Hashtable).Add(joinNumber, jl)
                            End If
                            Exit While
                        End If
                    End While
                End If
            End If
        End Sub

        ''' <summary>
        ''' Must run after every AddJoinList call, because lists are linked to buttons only at the
        ''' end of this method. It places a title at y 2, then 20-pixel buttons every 21 pixels from
        ''' y 23, primary columns first with a key image, then the remaining keys. Two primary keys
        ''' and one other key give a height of 23 + 3 * 21 + 5 = 91.
        ''' </summary>
        Public Overloads Sub CreateControl(ByVal keys As Hashtable, diagramWidth As Integer)
            Me.BackColor = SystemColors.ControlLightLight
            Me.BorderStyle = BorderStyle.FixedSingle
            'Find Name
            Dim labelTable As New Label
            Dim position As Integer = 0
            labelTable.Text = String.Concat(_Table.TableName, " Table")
            labelTable.ImageAlign = ContentAlignment.TopCenter
            labelTable.Size = New Size(146, 20)
            Dim prevFont As Font = Me.Font
            labelTable.Font = New Font(prevFont, FontStyle.Bold)
            labelTable.Location = New Point(10, 2)
            Me.Controls.Add(labelTable)
            ' keys must contain this table's name, as built by UpdateTableKeys; otherwise the
            ' lookup below yields Nothing and the chained Item call throws.
            position = position + 23

            'determine keys
            _PK = CType(CType(keys.Item(_Table.TableName), Hashtable).Item("PK"), List(Of String))
            For Each pk As String In _PK
                Dim buttonPK As New Button
                Dim imagePath As String
                buttonPK.Text = pk
                imagePath = GalvaVik.Designer.SharedUtils.GetDesignerImages(GalvaVik.Designer.DesignerSettings.Current.Theme, "Key.png")
                ' The file image is copied into a new Bitmap and disposed straight away, so the
                ' file is not held open; DisposeDiagrams later disposes the copy.
                Using fileImage As Image = Image.FromFile(imagePath)
                    buttonPK.Image = New Bitmap(fileImage)
                End Using
                buttonPK.ImageAlign = ContentAlignment.TopLeft
                buttonPK.TextImageRelation = TextImageRelation.ImageBeforeText
                buttonPK.TextAlign = ContentAlignment.MiddleLeft
                buttonPK.Size = New Size(130, 20)
                buttonPK.Location = New Point(10, position)
                buttonPK.BackColor = SystemColors.Control
                AddHandler buttonPK.Click, AddressOf btn_Click
                Dim ht As New Hashtable
                _PKButtons.Add(buttonPK, ht)
                Me.Controls.Add(buttonPK)
                position = position + 21
            Next
            ' Keys already present in _PK are skipped, so each field gets one button.
            _FK = New List(Of String)
            For Each key As String In CType(CType(keys.Item(_Table.TableName), Hashtable).Item("Keys"), List(Of String))
                If Not _PK.Contains(key) Then
                    _FK.Add(key)
                End If
            Next
            For Each key As String In _FK
                Dim buttonFK As New Button
                buttonFK.Text = key
                buttonFK.TextAlign = ContentAlignment.MiddleLeft
                buttonFK.Size = New Size(130, 20)
                buttonFK.Location = New Point(10, position)
                buttonFK.BackColor = SystemColors.Control
                AddHandler buttonFK.Click, AddressOf btn_Click
                Dim ht As New Hashtable
                _FKButtons.Add(buttonFK, ht)
                Me.Controls.Add(buttonFK)
                position = position + 21
            Next

            ' The buttons exist only from this point, so the lists stored earlier by AddJoinList
            ' can now be attached to them.
            For Each de As DictionaryEntry In _JLHT
                AddJoinListToButtons(de)
            Next
            Me.Size = New Size(diagramWidth, position + 5)
        End Sub

        Public Function GetButtons() As List(Of Button)
            Dim l As List(Of Button) = New List(Of Button)
            For Each b As Button In _PKButtons.Keys
                l.Add(b)
            Next
            For Each b As Button In _FKButtons.Keys
                l.Add(b)
            Next
            Return l
        End Function

        ''' <summary>
        ''' Colors the button with the current hop's color, then keeps only the join lists whose
        ''' join at that hop uses this button's field on this table. When this diagram is the hop's
        ''' destination, the field must be the join's ToField; when it is the hop's source, the
        ''' field must be the FromField. The result goes to the dialog through JoinsSelected,
        ''' together with the button's vertical center in diagram coordinates.
        ''' </summary>
        Private Sub btn_Click(ByVal sender As Object, ByVal e As EventArgs)
            _GetJoinSelection.Invoke(_Selection)
            Select Case _Selection
                Case 0
                    CType(sender, Button).BackColor = _FirstColor
                Case 1
                    CType(sender, Button).BackColor = _SecondColor
                Case 2
                    CType(sender, Button).BackColor = _ThirdColor
                Case Else
                    CType(sender, Button).BackColor = _FirstColor
            End Select
            'create a new hashtable
            Dim jlHT As Hashtable = _PKButtons.Item(CType(sender, Button))
            If jlHT Is Nothing OrElse jlHT.Count = 0 Then
                jlHT = _FKButtons.Item(CType(sender, Button))
            End If
            Dim newHT As New Hashtable
            For Each de As DictionaryEntry In jlHT
                Dim jl As BlockEditor.Join
                jl = CType(de.Value, List(Of BlockEditor.Join)).Item(_Selection)
                ' _TableOrder greater than _Selection means this table is the hop's destination;
                ' equal means it is the hop's source. Diagrams left of the hop keep nothing.
                If _TableOrder > _Selection Then
                    If jl.ToTable.TableName = _Table.TableName AndAlso jl.ToField = CType(sender, Button).Text Then
                        newHT.Add(de.Key, de.Value)
                    End If
                ElseIf _TableOrder = _Selection Then
                    If jl.FromTable.TableName = _Table.TableName AndAlso jl.FromField = CType(sender, Button).Text Then
                        newHT.Add(de.Key, de.Value)
                    End If
                End If
            Next
            ' Example: a button at y 44 with height 20 gives 54, which DrawLinesForPanel then
            ' offsets by the diagram's own y.
            Dim buttonY As Integer = CType(sender, Button).Location.Y + CType(sender, Button).Height \ 2
            _RaiseJoinsSelected(Me, newHT, _Selection, _TableOrder, buttonY)
        End Sub

        ''' <summary>
        ''' Clicks the first button found, primary buttons before the others, that carries the given
        ''' join number; when several do, Hashtable order decides which. Nothing is clicked if none
        ''' carries it.
        ''' </summary>
        Public Sub ClickButtonWithJoin(ByVal JoinNumber As Integer)
            'find join number
            Dim dictEntry As IDictionaryEnumerator = _PKButtons.GetEnumerator
            While dictEntry.MoveNext
                If CType(dictEntry.Value, Hashtable).ContainsKey(JoinNumber) Then
                    CType(dictEntry.Key, Button).PerformClick()
                    Return
                End If
            End While
            dictEntry = _FKButtons.GetEnumerator
            While dictEntry.MoveNext
                If CType(dictEntry.Value, Hashtable).ContainsKey(JoinNumber) Then
                    CType(dictEntry.Key, Button).PerformClick()
                    Return
                End If
            End While
        End Sub

        ''' <summary>
        ''' Disables every button, then re-enables those that carry at least one join number present
        ''' in jlHT; only the keys are compared, not the lists.
        ''' </summary>
        Public Sub DisableButtonsExceptForJoins(ByVal jlHT As Hashtable)
            _GetJoinSelection.Invoke(_Selection)

            For Each b As Button In _PKButtons.Keys
                b.Enabled = False
            Next
            For Each b As Button In _FKButtons.Keys
                b.Enabled = False
            Next
            Dim dictEntry As IDictionaryEnumerator = _PKButtons.GetEnumerator
            dictEntry.Reset()
            While dictEntry.MoveNext
                Dim d As IDictionaryEnumerator = CType(dictEntry.Value, Hashtable).GetEnumerator
                While d.MoveNext
                    If jlHT.ContainsKey(d.Key) Then
                        CType(dictEntry.Key, Button).Enabled = True
                    End If
                End While
            End While
            dictEntry = _FKButtons.GetEnumerator
            dictEntry.Reset()
            While dictEntry.MoveNext
                Dim d As IDictionaryEnumerator = CType(dictEntry.Value, Hashtable).GetEnumerator
                While d.MoveNext
                    If jlHT.ContainsKey(d.Key) Then
                        CType(dictEntry.Key, Button).Enabled = True
                    End If
                End While
            End While
        End Sub

        ''' <summary>
        ''' Narrows this diagram after a click in column originTableOrder and returns the buttons
        ''' left enabled; diagrams left of the origin return at once, untouched. In the hop's
        ''' destination column, buttons stay enabled if this hop's join ends on their field. In the
        ''' clicked column itself, buttons stay enabled if they start the following join. Every
        ''' other diagram ends with all buttons disabled. Lists missing from jlHT, or too short for
        ''' the hop, are purged, and a diagram left with no lists is greyed out and disabled.
        ''' </summary>
        Public Function ProcessJoinsSelected(ByVal jlHT As Hashtable, ByVal originTableOrder As Integer, ByVal disable As Boolean) As List(Of Button)
            Dim returnList As List(Of Button) = New List(Of Button)
            If _TableOrder < originTableOrder Then Return returnList

            _GetJoinSelection.Invoke(_Selection)

            For Each b As Button In _PKButtons.Keys
                b.Enabled = False
            Next
            For Each b As Button In _FKButtons.Keys
                b.Enabled = False
            Next
            If (_TableOrder > _Selection) Then
                Dim keysToRemove As List(Of Integer) = New List(Of Integer)
                Dim dictEntry As IDictionaryEnumerator = _PKButtons.GetEnumerator
                dictEntry.Reset()
                While dictEntry.MoveNext
                    Dim d As IDictionaryEnumerator = CType(dictEntry.Value, Hashtable).GetEnumerator
                    While d.MoveNext
                        If jlHT.ContainsKey(d.Key) Then
                            ' This diagram sits directly right of the clicked one, and the clicked
                            ' one is the hop's source: enable the buttons that are this hop's
                            ' ToField on this table. Clicking column 0 at hop 0 reaches here for
                            ' column 1.
                            If _TableOrder = originTableOrder + 1 AndAlso _Selection >= 0 AndAlso _TableOrder = _Selection + 1 Then
                                If CType(d.Value, List(Of BlockEditor.Join)).Count > _Selection Then
                                    Dim nextJoin As BlockEditor.Join = CType(d.Value, List(Of BlockEditor.Join)).Item(_Selection)
                                    If nextJoin.ToTable.TableName = _Table.TableName AndAlso nextJoin.ToField = CType(dictEntry.Key, Button).Text Then
                                        CType(dictEntry.Key, Button).Enabled = True
                                        If Not returnList.Contains(CType(dictEntry.Key, Button)) Then
                                            returnList.Add(CType(dictEntry.Key, Button))
                                        End If
                                    End If
                                Else
                                    ' A list with no join at this hop cannot continue here, so it
                                    ' is queued for removal.
                                    If Not keysToRemove.Contains(d.Key) Then
                                        keysToRemove.Add(d.Key)
                                    End If
                                End If
                            ElseIf _TableOrder = originTableOrder AndAlso _TableOrder = _Selection + 1 Then
                                If CType(d.Value, List(Of BlockEditor.Join)).Count > _Selection + 1 Then
                                    Dim nextJoin As BlockEditor.Join = CType(d.Value, List(Of BlockEditor.Join)).Item(_Selection + 1)
                                    If nextJoin.FromTable.TableName = _Table.TableName AndAlso nextJoin.FromField = CType(dictEntry.Key, Button).Text Then
                                        CType(dictEntry.Key, Button).Enabled = True
                                        If Not returnList.Contains(CType(dictEntry.Key, Button)) Then
                                            returnList.Add(CType(dictEntry.Key, Button))
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf Not keysToRemove.Contains(d.Key) Then
                            ' Lists outside the clicked selection are dropped from this diagram.
                            keysToRemove.Add(d.Key)
                        End If
                    End While
                End While
                'Repeat above for FK buttons
                dictEntry = _FKButtons.GetEnumerator
                dictEntry.Reset()
                While dictEntry.MoveNext
                    Dim d As IDictionaryEnumerator = CType(dictEntry.Value, Hashtable).GetEnumerator
                    While d.MoveNext
                        If jlHT.ContainsKey(d.Key) Then
                            If _TableOrder = originTableOrder + 1 AndAlso _Selection >= 0 AndAlso _TableOrder = _Selection + 1 Then
                                If CType(d.Value, List(Of BlockEditor.Join)).Count > _Selection Then
                                    Dim nextJoin As BlockEditor.Join = CType(d.Value, List(Of BlockEditor.Join)).Item(_Selection)
                                    If nextJoin.ToTable.TableName = _Table.TableName AndAlso nextJoin.ToField = CType(dictEntry.Key, Button).Text Then
                                        CType(dictEntry.Key, Button).Enabled = True
                                        If Not returnList.Contains(CType(dictEntry.Key, Button)) Then
                                            returnList.Add(CType(dictEntry.Key, Button))
                                        End If
                                    End If
                                Else
                                    If Not keysToRemove.Contains(d.Key) Then
                                        keysToRemove.Add(d.Key)
                                    End If
                                End If
                            ElseIf _TableOrder = originTableOrder AndAlso _TableOrder = _Selection + 1 Then
                                If CType(d.Value, List(Of BlockEditor.Join)).Count > _Selection + 1 Then
                                    Dim nextJoin As BlockEditor.Join = CType(d.Value, List(Of BlockEditor.Join)).Item(_Selection + 1)
                                    If nextJoin.FromTable.TableName = _Table.TableName AndAlso nextJoin.FromField = CType(dictEntry.Key, Button).Text Then
                                        CType(dictEntry.Key, Button).Enabled = True
                                        If Not returnList.Contains(CType(dictEntry.Key, Button)) Then
                                            returnList.Add(CType(dictEntry.Key, Button))
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf Not keysToRemove.Contains(d.Key) Then
                            keysToRemove.Add(d.Key)
                        End If
                    End While
                End While
                'Clean up the dictionary 
                For Each index As Integer In keysToRemove
                    ' Removal waits until both scans finish, so no Hashtable changes while it is
                    ' being enumerated. Each dropped number leaves the diagram's own list table
                    ' and every button's table.
                    _JLHT.Remove(index)
                    dictEntry = _PKButtons.GetEnumerator
                    dictEntry.Reset()
                    While dictEntry.MoveNext
                        CType(dictEntry.Value, Hashtable).Remove(index)
                    End While
                    dictEntry = _FKButtons.GetEnumerator
                    dictEntry.Reset()
                    While dictEntry.MoveNext
                        CType(dictEntry.Value, Hashtable).Remove(index)
                    End While
                Next
                ' No list passes through this diagram any more, so it is greyed out and disabled;
                ' otherwise it is shown again unless the caller asked for it to be disabled.
                If _JLHT.Count = 0 Then
                    For Each b As Button In _PKButtons.Keys
                        b.BackColor = SystemColors.Control
                    Next
                    For Each b As Button In _FKButtons.Keys
                        b.BackColor = SystemColors.Control
                    Next
                    Me.BackColor = SystemColors.Control
                    Me.Enabled = False
                ElseIf Not disable Then
                    Me.Enabled = True
                    Me.Visible = True
                End If
                If disable Then
                    Me.Enabled = False
                End If
            ElseIf _TableOrder = 0 AndAlso _Selection = 0 AndAlso originTableOrder = -1 Then
                'Special case process joins for A
                Dim dictEntry As IDictionaryEnumerator = _PKButtons.GetEnumerator
                ' Initial pass for column 0 before any click (origin -1): a button is enabled if
                ' some list's first join starts from this table. Here a button is added once per
                ' matching list, so a field shared by two lists is returned twice, and the caller
                ' then sees more than one button.
                dictEntry.Reset()
                While dictEntry.MoveNext
                    Dim d As IDictionaryEnumerator = CType(dictEntry.Value, Hashtable).GetEnumerator
                    While d.MoveNext
                        If jlHT.ContainsKey(d.Key) Then
                            Dim nextJoin As BlockEditor.Join = CType(d.Value, List(Of BlockEditor.Join)).Item(_Selection)
                            If nextJoin.FromTable.TableName = _Table.TableName Then
                                CType(dictEntry.Key, Button).Enabled = True
                                returnList.Add(CType(dictEntry.Key, Button))
                            End If
                        End If
                    End While
                End While
                'Repeat above for FK buttons
                dictEntry = _FKButtons.GetEnumerator
                dictEntry.Reset()
                While dictEntry.MoveNext
                    Dim d As IDictionaryEnumerator = CType(dictEntry.Value, Hashtable).GetEnumerator
                    While d.MoveNext
                        If jlHT.ContainsKey(d.Key) Then
                            Dim nextJoin As BlockEditor.Join = CType(d.Value, List(Of BlockEditor.Join)).Item(_Selection)
                            If nextJoin.FromTable.TableName = _Table.TableName Then
                                CType(dictEntry.Key, Button).Enabled = True
                                returnList.Add(CType(dictEntry.Key, Button))
                            End If
                        End If
                    End While
                End While
            End If
            Return returnList
        End Function
    End Class
#End Region

#Region " Events And Handlers "
    ''' <summary>
    ''' HandleJoinsSelected handles this event; the More button calls that handler directly, passing
    ''' sender Nothing and y -1.
    ''' </summary>
    Public Event JoinsSelected(ByVal sender As Object, ByVal jht As Hashtable, ByVal joinOrder As Integer, ByVal tableOrder As Integer, buttonPosY As Integer)
    Private Sub RaiseJoinsSelectedEventHandler(ByVal sender As Object, ByVal jht As Hashtable, ByVal joinOrder As Integer, ByVal tableOrder As Integer, buttonPosY As Integer)
        RaiseEvent JoinsSelected(sender, jht, joinOrder, tableOrder, buttonPosY)
    End Sub
    Delegate Sub RaiseJoinsSelectedDelegate(ByVal sender As Object, ByVal jht As Hashtable, ByVal joinOrder As Integer, ByVal tableOrder As Integer, buttonPosY As Integer)
    ''' <summary>
    ''' Handed to each TableDiagram so a diagram can raise this form's event.
    ''' </summary>
    Public RaiseJoinsSelectedEvent As RaiseJoinsSelectedDelegate = AddressOf RaiseJoinsSelectedEventHandler

    Delegate Sub GetRadioSelectionDelegate(ByRef selection As Integer)
    ''' <summary>
    ''' Handed to each diagram so it can read _SelectedJoin through the ByRef argument.
    ''' </summary>
    Private _GetRadioSelection As GetRadioSelectionDelegate = AddressOf GetRadioSelection
    Private Sub GetRadioSelection(ByRef selection As Integer)
        selection = _SelectedJoin
    End Sub

#End Region

#Region " Constructor "
    Public Sub New(ByVal payLoad As BlockEditor.SumsAndCountsPayload, ByVal currentTableName As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call as well.
        Initialize()
        _JLHT = New Hashtable
        _Payload = payLoad
        _CurrentTablename = currentTableName
        AddHandler JoinsSelected, AddressOf HandleJoinsSelected
        ' The sort must happen here, before any numbering. InitializeDiagrams numbers lists by
        ' their position, and HandleJoinsSelected uses that number to index _Payload.Joins for
        ' SelectedOriginalJoinList.
        Dim comp As New JoinListComparer
        _Payload.Joins.Sort(comp)
        pnlJoins.Visible = False
        pnlGraph.Visible = True
        Me.Text = String.Concat("Connect the ", _CurrentTablename, " table to the ", _Payload.TargetTable.TableName, " table")
    End Sub

    ''' <summary>
    ''' Builds the More button in code, and JoinSelected later places it into a panel. Also sets the
    ''' panel widths and connects each panel's Paint event to its PanelDrawing. A panel's left line
    ''' takes the previous hop's color and its right line the next hop's, so hop 0 is drawn in the
    ''' first color, hop 1 in the second and hop 2 in the third.
    ''' </summary>
    Private Sub Initialize()
        btnMore = New Button
        btnMore.Anchor = AnchorStyles.Left Or AnchorStyles.Top
        btnMore.Name = "btnMore"
        btnMore.Size = New Size(75, 23)
        btnMore.TabIndex = 4
        btnMore.Text = "More"
        btnMore.UseVisualStyleBackColor = True
        pnl1Table.Width = PanelWidth
        pnl2Table.Width = PanelWidth
        pnl3Table.Width = PanelWidth
        pnl4Table.Width = PanelWidth
        AddHandler btnMore.Click, AddressOf btnMore_Click
        AddHandler pnl1Table.Paint, AddressOf Panel1_Paint
        AddHandler pnl2Table.Paint, AddressOf Panel2_Paint
        AddHandler pnl3Table.Paint, AddressOf Panel3_Paint
        AddHandler pnl4Table.Paint, AddressOf Panel4_Paint

        ' 165 is DiagramIdent + DiagramWidth, the diagram's right edge, where right lines start.
        _Panel1Drawing = New PanelDrawing(DiagramIdent, 165, PanelWidth, _FirstColor, _FirstColor)
        _Panel2Drawing = New PanelDrawing(DiagramIdent, 165, PanelWidth, _FirstColor, _SecondColor)
        _Panel3Drawing = New PanelDrawing(DiagramIdent, 165, PanelWidth, _SecondColor, _ThirdColor)
        _Panel4Drawing = New PanelDrawing(DiagramIdent, 165, PanelWidth, _ThirdColor, _ThirdColor)
    End Sub

    ''' <summary>
    ''' -1 hides every line; Refresh repaints the panels straight away so stale lines disappear.
    ''' </summary>
    Private Sub ResetLines()
        _Panel1Drawing.ArrowAtTheEnd = False
        _Panel1Drawing.EndLeft = -1
        _Panel1Drawing.StartLeft = -1
        _Panel1Drawing.StartRight = -1
        _Panel2Drawing.ArrowAtTheEnd = False
        _Panel2Drawing.EndLeft = -1
        _Panel2Drawing.StartLeft = -1
        _Panel2Drawing.StartRight = -1
        _Panel3Drawing.ArrowAtTheEnd = False
        _Panel3Drawing.EndLeft = -1
        _Panel3Drawing.StartLeft = -1
        _Panel3Drawing.StartRight = -1
        _Panel4Drawing.ArrowAtTheEnd = False
        _Panel4Drawing.EndLeft = -1
        _Panel4Drawing.StartLeft = -1
        _Panel4Drawing.StartRight = -1
        pnl1Table.Refresh()
        pnl2Table.Refresh()
        pnl3Table.Refresh()
        pnl4Table.Refresh()
    End Sub

    ''' <summary>
    ''' Rebuilds everything from the payload: table keys, the processed and de-duplicated join
    ''' lists, and the diagrams in all four panels. With selectFirst, only the first list in sorted
    ''' order is laid out and its source button in panel 1 is clicked. Otherwise every list is laid
    ''' out and column 0 is narrowed, and its button is clicked when exactly one stays enabled.
    ''' </summary>
    Private Sub InitializeDiagrams(Optional ByVal selectFirst As Boolean = False)
        If _ActiveDiagrams Is Nothing Then
            _ActiveDiagrams = New List(Of String)
        End If
        _ActiveDiagrams.Clear()

        lblMainMessage.Visible = False    ' Note that this is a form level control
        ' _TableKeys must be new before ProcessJoins runs, because ProcessJoins fills it through
        ' UpdateTableKeys.
        _TableKeys = New Hashtable
        ResetLines()
        Dim jlNumber As Integer = 0
        If _JLHT Is Nothing Then
            _JLHT = New Hashtable
        End If
        _JLHT.Clear()
        For Each jl As List(Of BlockEditor.Join) In _Payload.Joins
            ' Keys are positions in _Payload.Joins, so a key still names the original list after
            ' ProcessJoins has rewritten its copy.
            _JLHT.Add(jlNumber, ProcessJoins(jl))
            jlNumber = jlNumber + 1
        Next
        ' l holds the surviving keys in comparer order, shortest paths first, and _JLHT is rebuilt
        ' with just those keys.
        Dim l As List(Of Integer) = EliminateDuplicateJoinLists(_JLHT)
        'Initial set up 
        EnablePanels()
        ' Diagrams are disposed before Controls.Clear, which removes controls without disposing
        ' them. The panel labels are added back because Clear removed them as well.
        DisposeDiagrams(pnl1Table)
        pnl1Table.Controls.Clear()
        pnl1Table.Controls.Add(lblPnl1)
        DisposeDiagrams(pnl2Table)
        pnl2Table.Controls.Clear()
        pnl2Table.Controls.Add(lblPnl2)
        DisposeDiagrams(pnl3Table)
        pnl3Table.Controls.Clear()
        pnl3Table.Controls.Add(lblPnl3)
        DisposeDiagrams(pnl4Table)
        pnl4Table.Controls.Clear()
        pnl4Table.Controls.Add(lblPnl4)
        _SelectedJoin = 0
        For Each jIndex As Integer In l
            Dim jl As List(Of BlockEditor.Join) = CType(_JLHT.Item(jIndex), List(Of BlockEditor.Join))
            Dim fromTable As String = _CurrentTablename
            Dim tableCount As Integer = 0
            Dim pnlTableCount As Integer = 0

            ' Join k puts its source table in panel k and its destination in panel k + 1; the
            ' destination of one join and the source of the next share one diagram, which
            ' GetDiagram finds again. Example: A->B followed by B->C fills panels 1 to 3 with A, B
            ' and C.
            For Each j As BlockEditor.Join In jl
                Dim pnlTable As Panel = GetPanel(tableCount)
                Dim tableDiagram As TableDiagram
                'If from table is A, Add diagram
                If j.FromTable.TableName.Equals(fromTable, StringComparison.InvariantCultureIgnoreCase) Then
                    tableDiagram = GetDiagram(pnlTable, j.FromTable.TableName)
                    If tableDiagram Is Nothing Then
                        tableDiagram = New TableDiagram(j.FromTable, _GetRadioSelection, RaiseJoinsSelectedEvent, _FirstColor, _SecondColor, _ThirdColor)
                        ' This position is provisional; CreateAllDiagramControls moves every
                        ' diagram once its height is known.
                        tableDiagram.Location = New Point(5, GetPosition(pnlTable))
                        'Tag diagram with tableid
                        tableDiagram.TableOrder = tableCount
                        pnlTable.Controls.Add(tableDiagram)
                    End If
                    tableDiagram.AddJoinList(jl, jIndex)
                    tableCount = tableCount + 1
                    pnlTable = GetPanel(tableCount)
                    tableDiagram = GetDiagram(pnlTable, j.ToTable.TableName)
                    If tableDiagram Is Nothing Then
                        tableDiagram = New TableDiagram(j.ToTable, _GetRadioSelection, RaiseJoinsSelectedEvent, _FirstColor, _SecondColor, _ThirdColor)
                        tableDiagram.Location = New Point(5, GetPosition(pnlTable))
                        'Tag diagram with tableid
                        tableDiagram.TableOrder = tableCount
                        pnlTable.Controls.Add(tableDiagram)
                    End If
                    tableDiagram.AddJoinList(jl, jIndex)
                    If Not _JLHT.ContainsKey(jIndex) Then
                        _JLHT.Add(jIndex, jl)
                    End If
                    'Increment 
                    fromTable = j.ToTable.TableName
                    pnlTableCount = pnlTableCount + 1
                Else
                    tableDiagram = GetDiagram(pnlTable, j.ToTable.TableName)
                    If tableDiagram Is Nothing Then
                        tableDiagram = New TableDiagram(j.ToTable, _GetRadioSelection, RaiseJoinsSelectedEvent, _FirstColor, _SecondColor, _ThirdColor)
                        tableDiagram.Location = New Point(5, GetPosition(pnlTable))
                        'Tag diagram with tableid
                        tableDiagram.TableOrder = tableCount
                        pnlTable.Controls.Add(tableDiagram)
                    End If
                    tableDiagram.AddJoinList(jl, jIndex)
                    tableCount = tableCount + 1
                    pnlTable = GetPanel(tableCount)
                    tableDiagram = GetDiagram(pnlTable, j.FromTable.TableName)
                    If tableDiagram Is Nothing Then
                        tableDiagram = New TableDiagram(j.FromTable, _GetRadioSelection, RaiseJoinsSelectedEvent, _FirstColor, _SecondColor, _ThirdColor)
                        tableDiagram.Location = New Point(5, GetPosition(pnlTable))
                        'Tag diagram with tableid
                        tableDiagram.TableOrder = tableCount
                        pnlTable.Controls.Add(tableDiagram)
                    End If
                    tableDiagram.AddJoinList(jl, jIndex)
                    If Not _JLHT.ContainsKey(jIndex) Then
                        _JLHT.Add(jIndex, jl)
                    End If
                    fromTable = j.FromTable.TableName
                    pnlTableCount = pnlTableCount + 1
                End If
            Next
            ' With selectFirst, only the first list is laid out, so the dialog opens on a single
            ' path.
            If selectFirst Then
                Exit For
            End If
        Next
        ' Buttons are created only now, after all lists have been added, so each button sees every
        ' list attached to its diagram.
        CreateAllDiagramControls(pnl1Table)
        CreateAllDiagramControls(pnl2Table)
        CreateAllDiagramControls(pnl3Table)
        CreateAllDiagramControls(pnl4Table)
        If selectFirst Then
            _SelectedJoin = 0
            SelectPanel(_SelectedJoin, 0, _SelectSource, _panelSelectedColor)
            ' l.Item(0) is the first list's key, and clicking its button in panel 1 starts the
            ' automatic walk along that path.
            GetDiagram(pnl1Table, _CurrentTablename).ClickButtonWithJoin(l.Item(0))
        Else
            ' An origin of -1 selects the initial case in TableDiagram.ProcessJoinsSelected; a
            ' button comes back only if exactly one is enabled in column 0.
            Dim b As Button = ProcessJoinsSelectedForPanel(0, _JLHT, 0, -1)
            If b IsNot Nothing Then
                b.PerformClick()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Diagrams are collected first, because removing them while iterating panel.Controls would
    ''' change the collection. Button images are detached and disposed one by one, since they are
    ''' the Bitmap copies made in CreateControl.
    ''' </summary>
    Friend Shared Sub DisposeDiagrams(ByVal panel As Panel)
        Dim diagrams As New List(Of TableDiagram)
        For Each c As Control In panel.Controls
            If TypeOf c Is TableDiagram Then
                diagrams.Add(CType(c, TableDiagram))
            End If
        Next
        For Each d As TableDiagram In diagrams
            panel.Controls.Remove(d)
            For Each b As Button In d.GetButtons
                Dim img As Image = b.Image
                If img IsNot Nothing Then
                    b.Image = Nothing
                    img.Dispose()
                End If
            Next
            d.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Builds each diagram's buttons and stacks the diagrams at x DiagramIdent from y 35, with 10
    ''' pixels between them; the panel ends 5 pixels below the last one. Heights of 91 and 49 place
    ''' the diagrams at 35 and 136 and make the panel 200 tall.
    ''' </summary>
    Private Sub CreateAllDiagramControls(ByVal panel As Panel)
        If Not panel Is Nothing AndAlso panel.Controls.Count > 0 Then
            Dim pos As Integer = 35
            For Each c As Control In panel.Controls
                If TypeOf c Is TableDiagram Then
                    CType(c, TableDiagram).CreateControl(_TableKeys, DiagramWidth)
                    CType(c, TableDiagram).Location = New Point(DiagramIdent, pos)
                    pos = pos + CType(c, TableDiagram).Size.Height + 10
                End If
            Next
            panel.Size = New Size(panel.Width, pos + 5)
        End If
    End Sub

    Private Sub JoinsSelectionDialog_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Layout waits until the form is shown, so panel sizes and positions come from the
        ' finished designer layout.
        InitializeDiagrams(True)
    End Sub

    ''' <summary>
    ''' Records the field a join uses for both of its tables. The first time a table is seen, its
    ''' "Keys" list starts with that field followed by any primary columns not already in it, and
    ''' its "PK" list is set; later joins only append new fields. Example: a first join on field c
    ''' of a table with primary columns p and c gives Keys [c, p] and PK [p, c].
    ''' </summary>
    Private Sub UpdateTableKeys(ByVal j As BlockEditor.Join)
        Dim aHT As Hashtable
        Dim l As List(Of String)
        Dim pks As List(Of String)
        If Not _TableKeys.ContainsKey(j.FromTable.TableName) Then
            aHT = New Hashtable
            _TableKeys.Add(j.FromTable.TableName, aHT)
            l = New List(Of String)
            l.Add(j.FromField)
            pks = New List(Of String)
            If j.FromTable.HasPrimayKey() Then
                For Each s As String In j.FromTable.GetPrimaryColumns
                    pks.Add(s)
                    If Not l.Contains(s) Then
                        l.Add(s)
                    End If
                Next
            End If
            aHT.Add("PK", pks)
            aHT.Add("Keys", l)
        Else
            aHT = CType(_TableKeys.Item(j.FromTable.TableName), Hashtable)
            l = CType(aHT.Item("Keys"), List(Of String))
            If Not l.Contains(j.FromField) Then
                l.Add(j.FromField)
            End If
            aHT.Item("Keys") = l
        End If
        _TableKeys.Item(j.FromTable.TableName) = aHT
        aHT = New Hashtable
        If Not _TableKeys.ContainsKey(j.ToTable.TableName) Then
            aHT = New Hashtable
            _TableKeys.Add(j.ToTable.TableName, aHT)
            l = New List(Of String)
            l.Add(j.ToField)
            pks = New List(Of String)
            If j.ToTable.HasPrimayKey() Then
                For Each s As String In j.ToTable.GetPrimaryColumns
                    pks.Add(s)
                    If Not l.Contains(s) Then
                        l.Add(s)
                    End If
                Next
            End If
            aHT.Add("PK", pks)
            aHT.Add("Keys", l)
        Else
            aHT = CType(_TableKeys.Item(j.ToTable.TableName), Hashtable)
            l = CType(aHT.Item("Keys"), List(Of String))
            If Not l.Contains(j.ToField) Then
                l.Add(j.ToField)
            End If
            aHT.Item("Keys") = l
        End If
        _TableKeys.Item(j.ToTable.TableName) = aHT
    End Sub

    ''' <summary>
    ''' Copies the entries into parallel key and list lists, bubble-sorts them, then removes each
    ''' list equal to its predecessor, keeping the first of each run. ht is cleared and refilled
    ''' with the survivors. Their keys are returned in sorted order, because the rebuilt Hashtable
    ''' keeps no order.
    ''' </summary>
    Private Function EliminateDuplicateJoinLists(ByRef ht As Hashtable) As List(Of Integer)
        Dim comp As New JoinListComparer
        Dim l As List(Of List(Of BlockEditor.Join)) = New List(Of List(Of BlockEditor.Join))
        Dim intList As List(Of Integer) = New List(Of Integer)
        For Each de As DictionaryEntry In ht
            l.Add(CType(de.Value, List(Of BlockEditor.Join)))
            intList.Add(de.Key)
        Next
        Dim index As Integer = 0
        Dim n As Integer = ht.Count
        Dim newN As Integer
        Dim oldjl As List(Of BlockEditor.Join)
        Dim okey As Integer
        ' Each pass stops at the last swap position, since everything after it is already in
        ' order, and the sort ends when n reaches 0 or 1. With three lists where only the first
        ' pair swaps, n becomes 1 and sorting stops.
        While n > 1
            newN = 0
            For i As Integer = 0 To n - 2
                If comp.Compare(l.Item(i), l.Item(i + 1)) > 0 Then
                    'Swap
                    oldjl = l.Item(i)
                    okey = intList.Item(i)
                    l.Item(i) = l.Item(i + 1)
                    intList.Item(i) = intList.Item(i + 1)
                    l.Item(i + 1) = oldjl
                    intList.Item(i + 1) = okey
                    newN = i + 1
                End If
            Next
            n = newN
        End While
        ' Walking backward means RemoveAt leaves the indexes still to be visited unchanged; equal
        ' lists are adjacent after sorting, so one pass finds them all.
        For i As Integer = l.Count - 1 To 1 Step -1
            If comp.Compare(l.Item(i), l.Item(i - 1)) = 0 Then
                l.RemoveAt(i)
                intList.RemoveAt(i)
            End If
        Next
        ht.Clear()
        For i As Integer = 0 To l.Count - 1
            ht.Add(intList.Item(i), l.Item(i))
        Next
        Return intList
    End Function

    Private Sub JoinSelected(ByVal enableMore As Boolean)
        Dim nextPanel As Panel
        If enableMore Then
            ' The More button goes below the last control in the current hop's destination panel,
            ' and the panels after it are hidden. With _SelectedJoin 0 it lands in pnl2Table, that
            ' panel becomes y + 25 + 23 tall, and pnl3Table and pnl4Table are hidden.
            Select Case _SelectedJoin + 1
                Case 1
                    nextPanel = pnl2Table
                Case 2
                    nextPanel = pnl3Table
                Case 3
                    nextPanel = pnl4Table
            End Select
            Dim y As Integer = GetPosition(nextPanel)
            nextPanel.Size = New Size(nextPanel.Width, y + 25 + btnMore.Height)
            btnMore.Location = New Point(10, y + 10)
            nextPanel.Controls.Add(btnMore)
            btnMore.Enabled = True
            btnMore.Visible = True
            Select Case _SelectedJoin + 1
                Case 1
                    pnl3Table.Visible = False
                    pnl4Table.Visible = False
                Case 2
                    pnl4Table.Visible = False
            End Select
        End If
        ' A complete path now exists, so OK is enabled and the message prompts the user to accept
        ' the path or change it.
        btnOK.Enabled = True
        lblMainMessage.Text = "The path connecting your tables is shown.  Press OK to accept or Change to modify."
        lblMainMessage.Visible = True
    End Sub

    ''' <summary>
    ''' Reacts to a button click or to the More button. It first draws the connector, then checks
    ''' whether the click completes a path. If it does not, it narrows all four panels and moves the
    ''' hop highlight. It then clicks the button from the first panel that has exactly one enabled;
    ''' that click comes back here through the event, so single choices are followed automatically.
    ''' </summary>
    Private Sub HandleJoinsSelected(ByVal sender As Object, ByVal jht As Hashtable, ByVal joinOrder As Integer, ByVal tableOrder As Integer, buttonPosY As Integer)
        If _ActiveDiagrams Is Nothing Then
            _ActiveDiagrams = New List(Of String)
        End If
        _ActiveDiagrams.Clear()

        If Not sender Is Nothing AndAlso buttonPosY >= 0 Then
            DrawLinesForPanel(CType(sender, TableDiagram), buttonPosY, joinOrder, tableOrder)
        End If

        Dim enabledButton As Button = Nothing
        Dim button As Button = Nothing
        ' The click was on the destination of the current hop, and a list whose length equals
        ' joinOrder + 1 ends exactly here, so it becomes the selection. Example: at hop 0, a
        ' one-join list ends at column 1.
        If joinOrder + 1 = tableOrder AndAlso Not sender Is Nothing Then 'Deselect and select join
            For Each de As DictionaryEntry In jht
                If CType(de.Value, List(Of BlockEditor.Join)).Count = joinOrder + 1 Then
                    SelectPanel(_SelectedJoin, 1, "", _PanelColor)
                    ' de.Key is the list's position in the sorted _Payload.Joins and gives the
                    ' unprocessed list, while de.Value is the processed one. The destination panel
                    ' is then narrowed so that only buttons carrying this list stay enabled.
                    _SelectedOriginalJoinList = _Payload.Joins.Item(de.Key)
                    _SelectedModifiedJoinList = CType(de.Value, List(Of BlockEditor.Join))
                    ProcessJoinsSelectedForPanel(tableOrder, jht, joinOrder, tableOrder)
                    Dim newJT As New Hashtable
                    newJT.Add(de.Key, de.Value)
                    DisableButtonsExceptForJoins(_SelectedJoin + 1, newJT)
                    ' More is offered only when other lists remain; those lists stay in _JLHT,
                    ' without the chosen one, for btnMore_Click.
                    JoinSelected(jht.Count > 1)
                    _JLHT = jht
                    _JLHT.Remove(de.Key)
                    Return
                End If
            Next
        End If
        ' Every panel is narrowed, and the first button returned as a panel's sole enabled choice
        ' is kept for the automatic click.
        For i As Integer = 0 To 3 'Pass in joinable keys to each panel
            button = ProcessJoinsSelectedForPanel(i, jht, joinOrder, tableOrder)
            If Not button Is Nothing Then
                If enabledButton Is Nothing Then
                    enabledButton = button
                End If
            End If
        Next
        ' The More button path passes a joinOrder that could be negative, so both hop indexes are
        ' clamped to 0 before they select panels.
        If joinOrder < 0 Then
            joinOrder = 0
        End If
        If _SelectedJoin < 0 Then
            _SelectedJoin = 0
        End If
        ' A click on the destination of hop joinOrder moves the selection to the next hop and asks
        ' for its starting field; a click on the source asks for the ending field of the same hop.
        If joinOrder = tableOrder - 1 Then
            _SelectedJoin = joinOrder + 1
            SelectPanel(_SelectedJoin, 0, _SelectSource, _panelSelectedColor)
        ElseIf joinOrder = tableOrder Then
            SelectPanel(_SelectedJoin, 1, _SelectDest, _panelSelectedColor)
        End If
        ' PerformClick runs btn_Click, which raises JoinsSelected again, so the walk continues
        ' until a path ends or the user must choose.
        If enabledButton IsNot Nothing Then
            enabledButton.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Applies a selection to each diagram in one panel and removes any More button found there. A
    ''' diagram whose table is already enabled in an earlier panel right of the origin is disabled.
    ''' A button is returned only when exactly one was enabled. Otherwise the panel is hidden when
    ''' its index exceeds the longest list's join count; for example, lists of 2 joins use panels 0
    ''' to 2, so panel 3 is hidden.
    ''' </summary>
    Private Function ProcessJoinsSelectedForPanel(ByVal panelOrder As Integer, ByVal jht As Hashtable, ByVal joinOrder As Integer, ByVal tableOrder As Integer) As Button
        Dim pnl As Panel
        Dim buttonList As List(Of Button) = New List(Of Button)
        Select Case panelOrder
            Case 0
                pnl = pnl1Table
            Case 1
                pnl = pnl2Table
            Case 2
                pnl = pnl3Table
            Case 3
                pnl = pnl4Table
        End Select
        If Not pnl Is Nothing AndAlso pnl.Controls.Count > 0 Then
            Dim deleteControls As New List(Of Control)
            For Each c As Control In pnl.Controls
                If TypeOf c Is TableDiagram Then
                    If _ActiveDiagrams.Contains(CType(c, TableDiagram).TableName) Then
                        CType(c, TableDiagram).ProcessJoinsSelected(jht, tableOrder, True)
                        c.Enabled = False
                    Else
                        buttonList.AddRange(CType(c, TableDiagram).ProcessJoinsSelected(jht, tableOrder, False))
                        If c.Enabled AndAlso panelOrder > tableOrder Then
                            _ActiveDiagrams.Add(CType(c, TableDiagram).TableName)
                        End If
                    End If
                ElseIf TypeOf c Is Button AndAlso CType(c, Button).Name = btnMore.Name Then
                    deleteControls.Add(c)
                End If
            Next
            If deleteControls.Count > 0 Then
                For Each c As Control In deleteControls
                    pnl.Controls.Remove(c)
                Next
            End If
        End If
        If buttonList.Count = 1 Then
            Return buttonList.Item(0)
        Else
            Dim maxJoinCount As Integer = 0
            For Each de As DictionaryEntry In jht
                If CType(de.Value, List(Of BlockEditor.Join)).Count > maxJoinCount Then
                    maxJoinCount = CType(de.Value, List(Of BlockEditor.Join)).Count
                End If
            Next
            If panelOrder > maxJoinCount Then
                pnl.Visible = False
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Used after Change: if the current table's diagram in panel 1 has exactly one enabled button,
    ''' that button is clicked to start the walk.
    ''' </summary>
    Private Sub Preselect()
        Dim diagramTable As TableDiagram = GetDiagram(pnl1Table, _CurrentTablename)
        Dim objList As List(Of Button) = diagramTable.GetButtons
        Dim buttonList As List(Of Button) = New List(Of Button)
        For Each b As Button In objList
            If b.Enabled Then
                buttonList.Add(b)
            End If
        Next
        If buttonList.Count = 1 Then
            buttonList.Item(0).PerformClick()
        End If
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Returns a cleaned list of one path's joins starting at the current table. Joins from a field
    ''' to itself are dropped, and each join is turned to leave the table the path has reached.
    ''' Where a join does not start from the field the previous join ended on, the two are merged.
    ''' Every change restarts the scan from the beginning, until a full pass changes nothing.
    ''' </summary>
    Private Function ProcessJoins(ByVal jl As List(Of BlockEditor.Join)) As List(Of BlockEditor.Join)
        Dim l As List(Of BlockEditor.Join) = New List(Of BlockEditor.Join)
        Dim fromTable As String = _CurrentTablename
        Dim toTable As String = ""
        Dim templist As List(Of BlockEditor.Join) = New List(Of BlockEditor.Join)

        ' Edits act on the objects returned by Clone, held in a new list, so the lists in
        ' _Payload.Joins keep their order and length.
        For Each j As BlockEditor.Join In jl
            Dim newJ As BlockEditor.Join = j.Clone
            templist.Add(newJ)
        Next

        Dim isDone As Boolean = False
        While templist.Count > 0 AndAlso Not isDone
            l.Clear()
            fromTable = _CurrentTablename
            toTable = ""
            Dim index As Integer = 0
            isDone = True
            For Each j As BlockEditor.Join In templist
                'Are from and to same
                If j.FromTable.TableName = j.ToTable.TableName AndAlso String.Equals(j.FromField, j.ToField, StringComparison.InvariantCultureIgnoreCase) Then
                    ' Removing inside For Each is followed at once by Exit For, so the enumerator
                    ' never advances over a changed list.
                    templist.Remove(j)
                    isDone = False
                    Exit For
                End If
                ' Turns a join that is stored the other way round, so its FromTable is the table
                ' the path has reached. The tables are swapped, and FromField and ToField are
                ' swapped with them.
                If Not fromTable.Equals(j.FromTable.TableName, StringComparison.InvariantCultureIgnoreCase) Then
                    Dim j2 As BlockEditor.Join = j.Clone
                    j.FromTable = j2.ToTable
                    j.ToTable = j2.FromTable
                    j.FromField = j2.ToField
                    j.ToField = j2.FromField
                End If
                'Check if fromField and previous ToField don't match
                If index > 0 Then
                    ' toTable holds the previous join's ToField. Example: for A.x->B.y then
                    ' B.z->C.w, z differs from y, so the first join becomes A.x->C.w and the
                    ' second is removed.
                    If Not String.Equals(toTable, j.FromField, StringComparison.InvariantCultureIgnoreCase) Then
                        templist.Item(index - 1).ToTable = j.ToTable
                        templist.Item(index - 1).ToField = j.ToField
                        templist.Remove(j)
                        isDone = False
                        Exit For
                    End If
                End If
                fromTable = j.ToTable.TableName
                toTable = j.ToField
                index = index + 1
            Next
        End While
        ' Keys are recorded only for the joins that survive, so buttons exist only for their
        ' fields and for primary columns.
        For Each j As BlockEditor.Join In templist
            UpdateTableKeys(j)
        Next
        Return templist
    End Function

    ''' <summary>
    ''' Only enabled diagrams in the chosen panel are narrowed; a disabled diagram keeps its buttons
    ''' as they are.
    ''' </summary>
    Private Sub DisableButtonsExceptForJoins(ByVal panelOrder As Integer, ByVal jlHT As Hashtable)
        Dim pnl As Panel
        Select Case panelOrder
            Case 0
                pnl = pnl1Table
            Case 1
                pnl = pnl2Table
            Case 2
                pnl = pnl3Table
            Case 3
                pnl = pnl4Table
        End Select
        If Not pnl Is Nothing AndAlso pnl.Controls.Count > 0 Then
            For Each c As Control In pnl.Controls
                If c.Enabled AndAlso TypeOf c Is TableDiagram Then
                    CType(c, TableDiagram).DisableButtonsExceptForJoins(jlHT)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the first diagram in the panel whose TableName equals the name, or Nothing for an
    ''' empty or missing panel.
    ''' </summary>
    Private Function GetDiagram(ByVal panel As Panel, ByVal tableName As String) As TableDiagram
        If Not panel Is Nothing AndAlso panel.Controls.Count > 0 Then
            For Each c As Control In panel.Controls
                If TypeOf c Is TableDiagram AndAlso CType(c, TableDiagram).TableName = tableName Then
                    Return CType(c, TableDiagram)
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns a y at or below every control's bottom edge, 5 pixels under whichever control last
    ''' raised it, or 25 when the panel is empty or missing. A lone label ending at 20 leaves 25,
    ''' while a diagram spanning 35 to 126 gives 131.
    ''' </summary>
    Private Function GetPosition(ByVal panel As Panel) As Integer
        If Not panel Is Nothing AndAlso panel.Controls.Count > 0 Then
            Dim y As Integer = 25
            For Each c As Control In panel.Controls
                If c.Location.Y + c.Size.Height > y Then
                    y = c.Location.Y + c.Size.Height + 5
                End If
            Next
            Return y
        Else
            Return 25
        End If
    End Function


    ''' <summary>
    ''' Maps columns 0-3 to the four panels; any other value gives Nothing, so a path of more than
    ''' three joins has no panel for its later tables.
    ''' </summary>
    Private Function GetPanel(ByVal TableOrder As Integer) As Panel
        Select Case TableOrder
            Case 0
                Return pnl1Table
            Case 1
                Return pnl2Table
            Case 2
                Return pnl3Table
            Case 3
                Return pnl4Table
            Case Else
                Return Nothing
        End Select
    End Function
    'Enable and Show all tables starting with table order
    Private Sub EnablePanels(Optional ByVal startingPanel As Integer = 0)
        ' Panels before startingPanel keep their state, and a value above 3 changes nothing.
        Select Case startingPanel
            Case 0
                pnl1Table.Visible = True
                pnl1Table.Enabled = True
                pnl2Table.Enabled = True
                pnl2Table.Visible = True
                pnl3Table.Visible = True
                pnl3Table.Enabled = True
                pnl4Table.Enabled = True
                pnl4Table.Visible = True
            Case 1
                pnl2Table.Enabled = True
                pnl2Table.Visible = True
                pnl3Table.Visible = True
                pnl3Table.Enabled = True
                pnl4Table.Enabled = True
                pnl4Table.Visible = True
            Case 2
                pnl3Table.Visible = True
                pnl3Table.Enabled = True
                pnl4Table.Enabled = True
                pnl4Table.Visible = True
            Case 3
                pnl4Table.Enabled = True
                pnl4Table.Visible = True
        End Select
    End Sub

    ''' <summary>
    ''' Clears every panel's highlight and label, then highlights the pair pnlStartIndex and
    ''' pnlStartIndex + 1 and writes pnlText over the left panel (textpnlIndex 0) or the right one.
    ''' Both panels of the pair take the taller height, so the highlight forms one block. An index
    ''' above 2 only clears.
    ''' </summary>
    Private Sub SelectPanel(ByVal pnlStartIndex As Integer, ByVal textpnlIndex As Integer, ByVal pnlText As String, ByVal selectedColor As Color)
        pnl1Table.BackColor = _PanelColor
        pnl2Table.BackColor = _PanelColor
        pnl3Table.BackColor = _PanelColor
        pnl4Table.BackColor = _PanelColor
        lblPnl1.Text = ""
        lblPnl2.Text = ""
        lblPnl3.Text = ""
        lblPnl4.Text = ""
        Select Case pnlStartIndex
            Case 0
                If pnl1Table.Height > pnl2Table.Height Then
                    pnl2Table.Height = pnl1Table.Height
                End If
                If pnl2Table.Height > pnl1Table.Height Then
                    pnl1Table.Height = pnl2Table.Height
                End If
                pnl1Table.BackColor = selectedColor
                pnl2Table.BackColor = selectedColor
                If textpnlIndex = 0 Then
                    lblPnl1.Text = pnlText
                Else
                    lblPnl2.Text = pnlText
                End If
            Case 1
                If pnl2Table.Height > pnl3Table.Height Then
                    pnl3Table.Height = pnl2Table.Height
                End If
                If pnl3Table.Height > pnl2Table.Height Then
                    pnl2Table.Height = pnl3Table.Height
                End If
                pnl2Table.BackColor = selectedColor
                pnl3Table.BackColor = selectedColor
                If textpnlIndex = 0 Then
                    lblPnl2.Text = pnlText
                Else
                    lblPnl3.Text = pnlText
                End If
            Case 2
                If pnl3Table.Height > pnl4Table.Height Then
                    pnl4Table.Height = pnl3Table.Height
                End If
                If pnl4Table.Height > pnl3Table.Height Then
                    pnl3Table.Height = pnl4Table.Height
                End If
                pnl3Table.BackColor = selectedColor
                pnl4Table.BackColor = selectedColor
                If textpnlIndex = 0 Then
                    lblPnl3.Text = pnlText
                Else
                    lblPnl4.Text = pnlText
                End If
        End Select
    End Sub

    Private Sub pnlJoin_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The loop casts each child, so every control in pnlJoins must be a Panel.
        For Each p As Panel In pnlJoins.Controls
            p.BackColor = SystemColors.Control
        Next
        CType(sender, Panel).BackColor = SystemColors.ControlLightLight
    End Sub

    ''' <summary>
    ''' Unlike the initial layout, Change lays out every de-duplicated list, so the user can pick
    ''' among all paths again from the first hop.
    ''' </summary>
    Private Sub btnChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChange.Click
        btnOK.Enabled = False
        _SelectedJoin = 0
        SelectPanel(_SelectedJoin, 0, _SelectSource, _panelSelectedColor)
        InitializeDiagrams()
        Preselect()
    End Sub

    Private Sub btnMore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMore.Click
        ' btnMore is declared for Handles and also gets the AddHandler in Initialize, so one click
        ' can run this twice. Disabling the button on the first run makes the second run return at
        ' once.
        If Not CType(sender, Button).Enabled Then Return
        CType(sender, Button).Enabled = False
        EnablePanels(_SelectedJoin + 1)
        ' Sender Nothing and y -1 skip line drawing and the end-of-path branch, so the remaining
        ' lists in _JLHT are spread over the panels from the current hop onward.
        HandleJoinsSelected(Nothing, _JLHT, _SelectedJoin, _SelectedJoin + 1, -1)
        lblMainMessage.Visible = False
        btnOK.Enabled = False
    End Sub
#End Region

#Region " Drawing Functions "

    ''' <summary>
    ''' One line set per panel, built in Initialize and painted by that panel's Paint handler.
    ''' </summary>
    Private _Panel1Drawing As PanelDrawing
    Private _Panel2Drawing As PanelDrawing
    Private _Panel3Drawing As PanelDrawing
    Private _Panel4Drawing As PanelDrawing
    ''' <summary>
    ''' Hop colors, used for both buttons and lines: hop 0 takes the first, hop 1 the second, hop 2
    ''' the third. Field initializers run before the constructor body, so Initialize already sees
    ''' these values.
    ''' </summary>
    Private _FirstColor As Color = Color.Aqua
    Private _SecondColor As Color = Color.LightGreen
    Private _ThirdColor As Color = Color.LightPink
    ''' <summary>
    ''' posY is relative to the diagram, so the diagram's y is added to get panel coordinates; a
    ''' button center of 54 in a diagram at 35 gives 89. A click on a hop's destination draws this
    ''' panel's left line from the previous panel's outgoing y to the button, and clears both arrows
    ''' and this panel's right line. A click on a source starts this panel's right line at the
    ''' button, with an arrow.
    ''' </summary>
    Private Sub DrawLinesForPanel(ByVal diagram As TableDiagram, ByVal posY As Integer, ByVal joinOrder As Integer, ByVal tableOrder As Integer)
        Dim panel As Panel
        Dim previousPanel As Panel
        Dim panelLines As PanelDrawing
        Dim previousPanelLines As PanelDrawing
        Select Case tableOrder
            Case 0
                panel = pnl1Table
                previousPanel = Nothing
                panelLines = _Panel1Drawing
                previousPanelLines = Nothing
            Case 1
                panel = pnl2Table
                previousPanel = pnl1Table
                panelLines = _Panel2Drawing
                previousPanelLines = _Panel1Drawing
            Case 2
                panel = pnl3Table
                previousPanel = pnl2Table
                panelLines = _Panel3Drawing
                previousPanelLines = _Panel2Drawing
            Case 3
                panel = pnl4Table
                previousPanel = pnl3Table
                panelLines = _Panel4Drawing
                previousPanelLines = _Panel3Drawing
        End Select
        'Update panel size to match previous
        If Not panel Is Nothing AndAlso Not previousPanel Is Nothing Then
            ' Growing the panel to the previous panel's height keeps a left line that starts low
            ' in the previous panel inside this one.
            If panel.Height < previousPanel.Height Then
                panel.Height = previousPanel.Height
            End If
        End If

        If tableOrder > joinOrder AndAlso Not previousPanelLines Is Nothing Then
            previousPanelLines.ArrowAtTheEnd = False
            panelLines.ArrowAtTheEnd = False
            panelLines.StartLeft = previousPanelLines.StartRight
            panelLines.EndLeft = posY + diagram.Location.Y
            panelLines.StartRight = -1
        End If
        If tableOrder = joinOrder Then
            panelLines.StartRight = posY + diagram.Location.Y
            panelLines.ArrowAtTheEnd = True
        End If
    End Sub

    ''' <summary>
    ''' Each paint redraws from the stored line state, so lines survive any repaint until ResetLines
    ''' clears them.
    ''' </summary>
    Private Sub Panel1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        _Panel1Drawing.Draw(g)
    End Sub

    Private Sub Panel2_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        _Panel2Drawing.Draw(g)
    End Sub

    Private Sub Panel3_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        _Panel3Drawing.Draw(g)
    End Sub

    Private Sub Panel4_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        _Panel4Drawing.Draw(g)
    End Sub

#End Region

    ''' <summary>
    ''' Nothing until a path ends in HandleJoinsSelected; then it is the entry from the sorted
    ''' _Payload.Joins, before ProcessJoins changes.
    ''' </summary>
    Public ReadOnly Property SelectedOriginalJoinList() As List(Of BlockEditor.Join)
        Get
            Return _SelectedOriginalJoinList
        End Get
    End Property
    ''' <summary>
    ''' The ProcessJoins result for the same path: oriented away from the current table, with
    ''' self-joins dropped and mismatched hops merged.
    ''' </summary>
    Public ReadOnly Property SelectedModifiedJoinList() As List(Of BlockEditor.Join)
        Get
            Return _SelectedModifiedJoinList
        End Get
    End Property

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Return
    End Sub
End Class
End Namespace
