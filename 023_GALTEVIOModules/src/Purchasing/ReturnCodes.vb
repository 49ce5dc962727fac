Namespace Purchasing
    ''' <summary>
    ''' Return codes of the vendor invoice procedures as the PO invoice page compares them: sptVoucherDetailInsert
    ''' and sptVoucherUnApprove as returned, spGLUnPostVoucher negated (-3 closing date, -4 cleared).
    ''' </summary>
    Public Enum ReturnCodes
        InvoicePosted = -1
        InvalidDetailAmount = -1
        InvoicePaid = -2
        ProjectStatusError = -2
        VoucherPosted = -3
        InvalidDate = 3
        HasCleared = 4
    End Enum
End Namespace
