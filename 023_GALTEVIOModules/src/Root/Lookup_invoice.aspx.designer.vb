Option Strict On
Option Explicit On

Namespace Root
Partial Public Class lookup_invoice
End Class
End Namespace
