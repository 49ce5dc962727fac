Option Strict On
Option Explicit On

Namespace Root
Partial Public Class lookup_glaccount
End Class
End Namespace
