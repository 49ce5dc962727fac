Namespace Common
    ''' <summary>
    ''' Kind of an approval step (tApprovalStep.Action): the request pages offer 2 Approve and 3 Notify (ApprovalProcess treats 3 as notify-only).
    ''' </summary>
    Public Enum ApprovalAction As Short
        Approve = 2
        Notify = 3
    End Enum
End Namespace
