Namespace Billing
    ''' <summary>
    ''' Status values of a billing transaction (1 new, 2 submitted for approval, 3 rejected, 4 approved),
    ''' as the invoice pages read them.
    ''' </summary>
    Friend Module TransactionStatus
        Public Const icTRANSACTION_NEW As Integer = 1
        Public Const icTRANSACTION_UNAPPROVED As Integer = 2
        Public Const icTRANSACTION_REJECTED As Integer = 3
        Public Const icTRANSACTION_APPROVED As Integer = 4
    End Module
End Namespace
