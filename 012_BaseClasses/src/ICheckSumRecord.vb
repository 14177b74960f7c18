' Adds get and set of a CheckSumValue to an IRecord.
Imports BaseClasses.Data

Public Interface ICheckSumRecord
	Inherits IRecord
	Function GetCheckSumValue() As CheckSumValue
	Sub SetCheckSumValue(val As CheckSumValue)
End Interface
