Option Strict On
Option Explicit On


Namespace Services
Partial Public Class crm
End Class
End Namespace
