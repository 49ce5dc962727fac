Namespace Approval
    Partial Public Class approve_po
    End Class
End Namespace
