Option Strict On
Option Explicit On

Namespace Root
Partial Public Class lookup_email
End Class
End Namespace
