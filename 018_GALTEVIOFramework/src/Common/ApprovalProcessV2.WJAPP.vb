Namespace Common
    ' ApprovalProcessV2 members the WJAPP site (016) calls: its approval subclass reaches the DAL (d) as sp.
    Partial Public Class ApprovalProcessV2

        Protected ReadOnly Property sp As DAL
            Get
                Return d
            End Get
        End Property

    End Class
End Namespace
