Namespace Media
Partial Public Class mediaestimate_orders

    Protected msVendorID As String

    Protected msOrderNumber As String

    Protected msOrderDate1 As String

    Protected msOrderDate2 As String

    Protected msOrderStatus As String
End Class
End Namespace
