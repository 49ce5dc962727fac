Option Strict On
Option Explicit On


Namespace DataExchange
Partial Public Class _default
End Class
End Namespace
