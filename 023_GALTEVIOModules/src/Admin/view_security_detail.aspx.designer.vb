Option Strict On
Option Explicit On


Namespace Admin
Partial Public Class view_security_detail
End Class
End Namespace
