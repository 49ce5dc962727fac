Option Strict On
Option Explicit On


Partial Public Class Common
End Class
