Option Strict On
Option Explicit On


Namespace GL
Partial Public Class transaction_pu
End Class
End Namespace
