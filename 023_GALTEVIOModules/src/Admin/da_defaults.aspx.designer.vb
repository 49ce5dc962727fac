Option Strict On
Option Explicit On


Namespace Admin
    Partial Public Class da_defaults
    End Class
End Namespace
