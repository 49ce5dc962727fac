Namespace Requests
    ''' <summary>
    ''' Project request status (tRequest.Status) as the request pages number it: 1 not sent for approval
    ''' (also after a cancel), 2 sent for approval, 3 rejected, 4 approved.
    ''' </summary>
    Public Enum RequestStatus As Short
        Active = 1
    End Enum
End Namespace
