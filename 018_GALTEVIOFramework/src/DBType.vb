''' <summary>
''' Precision passed to DAL.AddParameter for a value of that SQL type (bigint holds 19 digits).
''' </summary>
Public Enum DBType
    BIGINT = 19
    ' Decimal places a double keeps, as OverrideBlank's RoundTo.
    DBDouble = 4
End Enum
