' Wraps a TableDefinition and an IRelationalDataAdapter in a BaseTable subclass that adds only
' constructors. The public constructor first runs the protected parameterless one, then stores the
' definition and the adapter.
#Region "Option Statements"

Option Explicit On
Option Strict On

#End Region

#Region "Imports statements"

Imports System.Web
Imports BaseClasses.Data
Imports BaseClasses.Data.BaseColumn
Imports BaseClasses.Data.SqlBuilder

#End Region 'Imports statements


Namespace Data

	<Serializable()> _
	Public Class KeylessTable
		Inherits BaseTable

#Region "Constructor"

		''' <summary>
		''' Constructor
		''' </summary>
		Protected Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Constructor for Keyless Tables
		''' </summary>
		''' <remarks></remarks>
		Public Sub New(ByVal definition As TableDefinition, ByVal adapter As IRelationalDataAdapter)
			Me.New()
			Me.TableDefinition = definition
			DataAdapter = adapter
		End Sub

#End Region 'Constructor

	End Class

End Namespace
