Option Strict On
Option Explicit On


Namespace Client
Partial Public Class specs
End Class
End Namespace
