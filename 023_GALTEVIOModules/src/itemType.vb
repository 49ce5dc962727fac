''' <summary>
''' Item types as tItem.ItemType stores them, for the item lookup's itemType filter: 3 is an expense
''' report (receipt) item. None (-1) is the lookups' any-type value, as ItemType.All in GALTEVIO.Framework.
''' </summary>
Public Enum itemType
    receiptItem = 3
    None = -1
End Enum
