Option Strict On
Option Explicit On

Namespace Media
Partial Public Class bc_headeraddr
End Class
End Namespace
