Option Strict On
Option Explicit On


Partial Public Class footer
End Class
