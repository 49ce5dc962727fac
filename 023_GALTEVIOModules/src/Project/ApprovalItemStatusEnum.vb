Namespace Project
    ''' <summary>
    ''' Reply status of a digital-art review item (ReplyStatus), as the review pages number it:
    ''' 0 awaiting response, 1 approved as is, 2 with comments, 3 see comments and resubmit, 4 rejected.
    ''' </summary>
    Public Enum ApprovalItemStatusEnum
        AwaitingResponse = 0
        ApprovedAsIs = 1
        ApprovedWithComments = 2
        SeeCommentsAndResubmit = 3
        Rejected = 4
    End Enum
End Namespace
