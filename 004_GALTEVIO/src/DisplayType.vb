''' <summary>
''' Display types of a custom-field row (the DisplayType column): 8 is static text, printed as a
''' heading; FieldSetTitle, the title row of a field set, takes 16, the first number after the
''' framework's field types (1 to 15).
''' </summary>
Public Enum DisplayType
    StaticText = 8
    FieldSetTitle = 16
End Enum
