Option Strict On
Option Explicit On

Namespace Services
Partial Public Class Staplegun
End Class
End Namespace
