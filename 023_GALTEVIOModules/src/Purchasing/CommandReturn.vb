Namespace Purchasing
    ''' <summary>
    ''' Return codes of the vendor invoice procedures as the other vendor invoice pages number them:
    ''' spGLPostVoucher (Functions.GetPostingErrorMessage "VOUCHER"), spGLUnPostVoucher and sptVoucherUnApprove.
    ''' </summary>
    Public Enum CommandReturn
        BadInvoiceStatus = -1
        BadApplicationStatus = -2
        AccountIsMissing = -2
        BadInvoiceBILLEDStatus = -3
        BadCreditAppliedStatus = -4
        TransactionCleared = -4
        PrebilledAccrualAccountIsMissing = -4
        BilledError = -5
        AccruedCostAcctIsMissing = -5
        BadTaxRateAccount = -11
        BadTaxRate2Account = -12
        ClosedDate = -100
    End Enum
End Namespace
