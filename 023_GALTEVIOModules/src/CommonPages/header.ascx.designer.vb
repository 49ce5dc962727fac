Option Strict On
Option Explicit On

Namespace CommonPages
Partial Public Class header
End Class
End Namespace
