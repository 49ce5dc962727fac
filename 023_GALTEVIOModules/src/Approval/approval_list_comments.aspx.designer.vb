Option Strict On
Option Explicit On


Namespace Approval
Partial Public Class approval_list_comments

End Class
End Namespace
