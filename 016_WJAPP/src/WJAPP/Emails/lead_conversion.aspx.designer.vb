Option Strict On
Option Explicit On


Namespace WJAPP.Emails
Partial Public Class lead_conversion

End Class
End Namespace
