Option Strict On
Option Explicit On


Namespace Approval
Partial Public Class approve_bc

End Class
End Namespace
