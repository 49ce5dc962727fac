''' <summary>The ActiveOnly value Functions.ValidClient takes: 1 finds active clients only.</summary>
Public Enum eClientStatus As Short
    Active = 1
End Enum
