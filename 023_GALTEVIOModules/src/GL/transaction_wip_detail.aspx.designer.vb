Option Strict On
Option Explicit On

Namespace GL
Partial Public Class transaction_wip_detail
End Class
End Namespace
