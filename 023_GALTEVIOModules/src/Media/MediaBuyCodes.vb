Namespace Media
    ''' <summary>The order kind (POKind) of an interactive (internet) buy, which takes insertion order numbers.</summary>
    Public Enum PurchaseOrderKind
        IONumbers = 4
    End Enum

    ''' <summary>Order status as the buys read it: 1 not yet released (draft), 4 released (approved).</summary>
    Public Enum POStatus As Short
        unreleased = 1
        released = 4
    End Enum

    ''' <summary>
    ''' The worksheet's status colours as numbered by the other buys for the same states: 0 not sent,
    ''' 1 sent (printed or e-mailed), 2 sent before and revised since.
    ''' </summary>
    Public Enum RecordStatusColor
        Red = 0
        Yellow = 1
        Purple = 2
    End Enum

    ''' <summary>The order status names the radio and TV buys use.</summary>
    Public NotInheritable Class PO
        Private Sub New()
        End Sub

        Public Enum Status As Short
            InProgress = POStatus.unreleased
            Closed = POStatus.released
        End Enum
    End Class
End Namespace
