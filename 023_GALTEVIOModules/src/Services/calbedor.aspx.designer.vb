Option Strict On
Option Explicit On


Namespace Services
Partial Public Class calbedor
End Class
End Namespace
