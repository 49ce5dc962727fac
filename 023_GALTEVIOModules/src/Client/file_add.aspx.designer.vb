Option Strict On
Option Explicit On

Namespace Client
Partial Public Class file_add
End Class
End Namespace
