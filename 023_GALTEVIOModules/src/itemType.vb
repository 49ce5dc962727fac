''' <summary>
''' Item types as tItem.ItemType stores them, for the item lookup's itemType filter: 3 is an expense
''' report (receipt) item.
''' </summary>
Public Enum itemType
    receiptItem = 3
End Enum
