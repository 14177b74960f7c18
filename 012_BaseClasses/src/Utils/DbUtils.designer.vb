Option Strict Off
Option Explicit On

Imports BaseClasses.Data
Imports System.Collections.Generic
Imports System.Web.UI
Imports BaseClasses.Utils.StringUtils
Imports BaseClasses.Data.SqlProvider
Imports Microsoft.VisualBasic
Imports System
Imports BaseClasses.Utils

#Region "BaseEntityfclsDataSource"

Namespace Utils
	Public Class DbUtils

#Region "Variables and Properties"

		Public SysPageRequest As System.Web.HttpRequest

#End Region

#Region "Helper Functions (static)"

		''' <summary>
		''' Creates a transaction if none exists.
		''' </summary>
		''' <remarks>
		''' Call EndTransaction() to end.
		''' 
		''' This pattern is useful when you call DbUtils.CommitTransaction from inside your
		''' code frequently and you only want to start a transaction at the first call in a session.
		''' </remarks>
		''' <example>
		''' StartTransaction
		''' do stuff
		''' CommitTransaction     'commits changes
		''' more stuff
		''' CommitTransaction     'commits changes
		''' more stuff
		''' CommitTransaction     'commits changes
		''' EndTransaction
		''' </example>
		Public Shared Sub StartTransaction()
			Try
				Dim trans As Object = SqlTransaction.GetOrCreateTransaction()
			Catch ex As Exception
				Throw New Exception(ex.Message)
			End Try
		End Sub

		''' <summary>
		''' Releases a transaction if exists
		''' </summary>
		''' <remarks>
		''' This is a safe function to use in conjunction with StartTransaction.
		''' </remarks>

		Public Shared Sub EndTransaction()
			Try
				Dim trans As Object = SqlTransaction.GetExistingTransaction()

				If Not IsNothing(trans) AndAlso Not IsDBNull(trans) Then
					CType(trans, SqlTransaction).Release(True)
					trans = System.DBNull.Value
				End If
			Catch ex As Exception
				Throw New Exception(ex.Message)
			End Try
		End Sub

		''' <summary>
		''' Call Commit more than once within a transaction, if the processing 
		''' gets complicated, for example, when you cross a business layer.
		''' 
		''' All records touched during this transaction are committed.
		''' </summary>

		Public Shared Sub CommitTransaction()
			Try
				Dim trans As Object = SqlTransaction.GetExistingTransaction()
				If Not IsNothing(trans) Then
					CType(trans, SqlTransaction).Commit()
				End If
			Catch ex As Exception
				Throw New Exception(ex.Message)
			End Try
		End Sub

		''' <summary>
		''' All modifications are cancelled.
		''' </summary>

		Public Shared Sub RollBackTransaction()
			Try
				Dim trans As Object = SqlTransaction.GetExistingTransaction()
				If Not IsNothing(trans) Then
					CType(trans, SqlTransaction).RollBack()
				End If
			Catch ex As Exception
				Throw New Exception(ex.Message)
			End Try
		End Sub


		''' <summary>
		''' Returns only the records that were just added.
		''' </summary>

		Public Shared Function GetCreatedRecords(recs As BaseRecord()) As BaseRecord()
			' copy all created recs into a new list
			Dim rl As New List(Of BaseRecord)

			If (Not recs Is Nothing) Then
				For Each rec As BaseRecord In recs
					If (rec.IsCreated) Then
						rl.Add(rec)
					End If
				Next
			End If

			Return rl.ToArray()
		End Function

#End Region

	End Class

End Namespace
#End Region
