Namespace Purchasing
    ''' <summary>Status of a vendor invoice (tVoucher.Status): 1 active, 2 awaiting approval, 4 approved.</summary>
    Public Enum VoucherStatus As Short
        Active = 1
        AwaitingApproval = 2
        Approved = 4
    End Enum
End Namespace
