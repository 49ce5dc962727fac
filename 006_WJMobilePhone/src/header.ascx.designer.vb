Option Strict On
Option Explicit On


Partial Public Class header
End Class
