Option Strict On
Option Explicit On


Partial Public Class opportunities
End Class
