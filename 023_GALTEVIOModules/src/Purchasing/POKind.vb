Namespace Purchasing
    ''' <summary>
    ''' Kinds of purchase order as tPurchaseOrder.POKind stores them (insertion orders are the print
    ''' buys, broadcast orders the TV buys).
    ''' </summary>
    Public Enum POKind
        PurchaseOrder = 0
        InsertionOrder = 1
        BroadcastOrder = 2
    End Enum
End Namespace
