Namespace Data

''' <summary>
''' The kind of a column value as the REST payloads carry it (the "ValueType" number next to each
''' value), telling the reader how to turn the text back into a value. Numbering starts at 1, so a
''' payload without a ValueType (read as 0) matches no kind.
''' </summary>
Public Enum ValueType
    AutoNumber = 1
    Lookup
    Numeric
    Text
    Binary
    File
    [Boolean]
    SmallNumeric
    DateWithoutTimeValue
    Currency
    BigNumeric
    BigFloating
    SmallFloating
    UserId
End Enum

End Namespace
