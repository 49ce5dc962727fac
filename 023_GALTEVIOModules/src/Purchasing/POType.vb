Namespace Purchasing
    ''' <summary>The order kinds (POKind) the vendor invoice page links to their own header pages.</summary>
    Public Enum POType
        IO = POKind.InsertionOrder
        BC = POKind.BroadcastOrder
    End Enum
End Namespace
