Option Strict On
Option Explicit On


Namespace Services
Partial Public Class attachments
End Class
End Namespace
