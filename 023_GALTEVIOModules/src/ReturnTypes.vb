''' <summary>
''' The value kind the charge-code page passes after the override value of OverrideBlank/OverrideNull
''' (Utilities takes it as RoundTo): a number keeps two decimals, e.g. a percentage of 33.333 gives 33.33.
''' </summary>
Public Enum ReturnTypes As Short
    eNumber = 2
End Enum
