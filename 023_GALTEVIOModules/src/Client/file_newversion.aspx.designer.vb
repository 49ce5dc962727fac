Option Strict On
Option Explicit On

Namespace Client
Partial Public Class file_newversion
End Class
End Namespace
