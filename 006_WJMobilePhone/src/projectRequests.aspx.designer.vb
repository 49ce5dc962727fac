Option Strict On
Option Explicit On


Partial Public Class projectRequests
End Class
