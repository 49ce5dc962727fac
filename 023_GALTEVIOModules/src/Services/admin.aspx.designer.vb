Option Strict On
Option Explicit On

Namespace Services
Partial Public Class admin
End Class
End Namespace
