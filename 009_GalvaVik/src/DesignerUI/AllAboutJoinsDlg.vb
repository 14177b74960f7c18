' Declares the state for a dialog built from tables, fields and joins. It holds hashtables and
' lists for tables and fields, display text constants, colors, fixed layout sizes, four private
' TableBox layouts and three callback delegates. TableBox groups one box's position, size, row
' data, selection flag, colors and GDI drawing objects. JoinPanel is a Panel subclass that keeps
' its own field lists, lookup hashtables, colors, selected index and copies of the selection and
' more-join callbacks. Nothing here sets or connects these fields, so whatever uses them must
' assign them first.
Namespace DesignerUI
Friend Class AllAboutJoinsDlg

	Friend _joinDefinition As AAV.gt
	Friend _joinsHT As Hashtable
	Friend _tableName As String
	Friend _table1HT As Hashtable
	Friend _table2HT As Hashtable
	Friend _table3HT As Hashtable
	Friend _table4HT As Hashtable
	Friend _fieldsHT As Hashtable
	Friend _joinCount As Integer
	Friend _tableNames As List(Of String)
	Friend _startFields As List(Of AAV.gs)
	Friend _endFields As List(Of AAV.gs)

	Friend Const PleaseSelectText As String = "--Please Select--"
	''' <summary>
	''' The leading and trailing spaces let these pieces be joined directly into text such as "A = B
	''' AND C = D" with no extra padding.
	''' </summary>
	Friend Const EqualsText As String = " = "
	Friend Const AndText As String = " AND "
	Friend Const SelectStartingFieldText As String = "Select starting field"
	Friend Const SelectEndingFieldText As String = "Select ending field"

	Friend _lineColor As Color
	Friend _selectedLineColor As Color

	Friend Const TableWidth As Integer = 150
	Friend Const TableHeight As Integer = 175
	Friend Const RowHeight As Integer = 15

	Private _box1 As TableBox
	Private _box2 As TableBox
	Private _box3 As TableBox
	Private _box4 As TableBox

	Friend _headerColor As Color
	Friend _fieldColor As Color
	Friend _highlightColor As Color

	Friend _changeJoinHandler As ChangeJoinDelegate
	Friend _moreJoinHandler As MoreJoinDelegate
	Friend _selectionHandler As SelectionDelegate

	Private Class TableBox
		Friend _left As Integer
		Friend _top As Integer
		Friend _width As Integer
		Friend _height As Integer
		Friend _rowHeight As Integer
		Friend _rowCount As Integer
		Friend _isSelected As Boolean
		Friend _backColor As Color
		Friend _foreColor As Color
		''' <summary>
		''' Pen and SolidBrush hold GDI resources and implement IDisposable, so the code that
		''' creates them here owns disposing them.
		''' </summary>
		Friend _borderPen As Pen
		Friend _linePen As Pen
		Friend _highlightPen As Pen
		Friend _fillBrush As SolidBrush
	End Class

	Public Delegate Sub ChangeJoinDelegate(ByVal sender As Object, ByVal jht As Hashtable, ByVal joinOrder As Integer, ByVal tableOrder As Integer, ByVal buttonPosY As Integer)
	''' <summary>
	''' This has the same signature as ChangeJoinDelegate but is a separate delegate type, so an
	''' instance of one cannot be assigned to a variable of the other.
	''' </summary>
	Public Delegate Sub MoreJoinDelegate(ByVal sender As Object, ByVal jht As Hashtable, ByVal joinOrder As Integer, ByVal tableOrder As Integer, ByVal buttonPosY As Integer)
	''' <summary>
	''' ByRef lets a handler write a new value back into the caller's variable.
	''' </summary>
	Public Delegate Sub SelectionDelegate(ByRef selection As Integer)

	Private Class JoinPanel
		Inherits System.Windows.Forms.Panel

		Friend _context As GalvaVik.Designer.W.x
		Friend _leftFields As List(Of String)
		Friend _rightFields As List(Of String)
		Friend _fieldsHT As Hashtable
		Friend _positionsHT As Hashtable
		Friend _labelsHT As Hashtable
		Friend _normalColor As Color
		Friend _hoverColor As Color
		Friend _selectedColor As Color
		Friend _borderColor As Color
		Friend _selectedIndex As Integer
		Friend _selectionHandler As SelectionDelegate
		Friend _moreJoinHandler As MoreJoinDelegate
		Friend _buttonPosY As Integer
	End Class
End Class
End Namespace
