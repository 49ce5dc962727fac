Option Strict On
Option Explicit On


Namespace Admin
Partial Public Class taskassignmenttype_detail
End Class
End Namespace
