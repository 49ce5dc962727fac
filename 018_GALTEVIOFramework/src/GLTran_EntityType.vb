''' <summary>
''' The entity a GL transaction or temporary Avalara tax row belongs to (the @Entity value: tBilling = 1).
''' </summary>
Public Enum GLTran_EntityType
    Billing = 1
End Enum
