Namespace Global.GALTEVIO.Framework
    ''' <summary>Status of a vendor invoice as sptVoucherUpdateStatus stores it (the pages' "status = 2" and "status = 4").</summary>
    Public Enum InvoiceStatus As Short
        ReadyForApproval = 2
        Approved = 4
    End Enum
End Namespace
