Namespace Common
    ' ApprovalProcessV2 members the WJAPP site (016) calls: its approval subclass reaches the DAL (d) as sp.
    Partial Public Class ApprovalProcessV2

        ' Status written to the approved entity (sptChangeUpdateStatus / sptRequestUpdateStatus); 3 is rejected there.
        Public Enum EntityStatus
            TEMPLATE_APPROVAL_REJECTED = 3
        End Enum

        Protected ReadOnly Property sp As DAL
            Get
                Return d
            End Get
        End Property

    End Class
End Namespace
