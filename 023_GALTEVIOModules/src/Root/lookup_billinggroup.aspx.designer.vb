Option Strict On
Option Explicit On

Namespace Root
Partial Public Class lookup_billinggroup
End Class
End Namespace
