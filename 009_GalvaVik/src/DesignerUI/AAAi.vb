' Declares only constants: named Integer status codes, with no type or method in this class that
' uses them.
#Region "Imports"


Imports GalvaVik.Design

#End Region

Namespace DesignerUI
	Friend Class AAAi
#Region "Member Variables"

#Region "Status codes returned when subscribing and unsubscribing from events"

		''' <summary>
		''' Stored as signed 32-bit Integer, so a code with the high bit set reads as negative;
		''' compare a returned status against these as Integer, because widening either side to Long
		''' or UInteger gives a different number and the match fails.
		''' </summary>
		Friend Const E_CANTCONNECT_NOCONNECTIONPOINT As Integer = -2146697214
		Friend Const E_CANTCONNECT_TOOMANYSINKS As Integer = -2146697213
		Friend Const S_ALREADYSUBSCRIBED As Integer = -2146697212
		Friend Const E_ATTRIBUTENOTFOUND As Integer = -2146697211
		Friend Const E_INVALIDACTION As Integer = -2146697210
		Friend Const E_INVALIDNAMESPACE As Integer = -2146697209
		Friend Const E_INVALIDPROPERTYNAME As Integer = -2146697208
		Friend Const E_ITEMNOTFOUND As Integer = -2146697207
		Friend Const E_UNRECOGNIZEDFORMAT As Integer = -2146697206
		Friend Const E_VALUEOUTOFRANGE As Integer = -2146697205
		Friend Const S_ENUMCOMPLETE As Integer = -2146697204
		Friend Const WBEM_E_CRITICAL_ERROR As Integer = -2146697203
		Friend Const WBEM_E_NOT_FOUND As Integer = -2146697202
		Friend Const WBEM_E_INVALID_OBJECT_PATH As Integer = -2146697201
		Friend Const WBEM_S_FALSE As Integer = -2146697200
		''' <summary>
		''' The values rise by one from -2146697214 to -2146697200, then skip three before
		''' continuing at -2146697196.
		''' </summary>
		Friend Const WBEM_S_DEMORSHALLING_OBJECT As Integer = -2146697196
		Friend Const WBEM_S_NO_MORE_DATA As Integer = -2146697195
		Friend Const WBEM_S_OPERATION_CANCELLED As Integer = -2146697194
		Friend Const WBEM_S_TIMEDOUT As Integer = -2146697193
		Friend Const WBEM_S_NO_ERROR As Integer = -2146697192
		Friend Const WBEM_E_FAILED As Integer = -2146697960
		Friend Const WBEM_E_ACCESS_DENIED As Integer = -2146696704
		Friend Const WBEM_E_PROVIDER_FAILURE As Integer = -2146696448

#End Region

#End Region

	End Class

End Namespace
